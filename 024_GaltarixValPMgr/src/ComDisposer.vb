Imports System.Runtime.InteropServices

''' <summary>
''' Releases the wrapped COM object when a Using block ends, and does so only once; a managed
''' object is left alone.
''' </summary>
Friend Class ComDisposer
    Implements IDisposable

    Private comObject As Object

    Public Sub New(ByVal comObject As Object)
        Me.comObject = comObject
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If comObject IsNot Nothing AndAlso Marshal.IsComObject(comObject) Then
            Marshal.FinalReleaseComObject(comObject)
            comObject = Nothing
        End If
    End Sub

End Class
