Imports System.Runtime.InteropServices

''' <summary>
''' Releases the wrapped COM object when a Using block ends, and does so only once.
''' </summary>
Friend Class ComDisposer
    Implements IDisposable

    Private comObject As Object

    Public Sub New(ByVal comObject As Object)
        Me.comObject = comObject
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If comObject IsNot Nothing Then
            Marshal.FinalReleaseComObject(comObject)
            comObject = Nothing
        End If
    End Sub

End Class
