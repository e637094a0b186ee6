' Keeps one error text per control in a dictionary, replacing earlier text for the same control.
' GetError returns an empty string for a control that was never set, and the container argument is
' ignored.
Imports System.Windows.Forms
Imports System.ComponentModel

Class ErrorProvider
    Private items As New Dictionary(Of Control, String)

    Public Sub New(ByVal container As IContainer)
    End Sub

    Public Sub Clear()
        items.Clear()
    End Sub

    Public Sub SetError(ByVal control As Control, ByVal value As String)
        items(control) = value
    End Sub

    Public Function GetError(ByVal control As Control) As String
        If items.ContainsKey(control) Then
            Return items(control)
        Else
            Return String.Empty
        End If
    End Function
End Class
