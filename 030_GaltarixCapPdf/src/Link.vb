''' <summary>
''' A row of the document information grid: a PDF document information entry (Destination) and
''' the index or batch field that fills it (Source, of SourceType).
''' </summary>
Public Class Link
    Public Sub New(ByVal destination As String)
        Me.Destination = destination
    End Sub

    Public Property Destination As String
    Public Property Source As String
    Public Property SourceType As Galtarix.ReleaseLib.LinkSourceType
End Class
