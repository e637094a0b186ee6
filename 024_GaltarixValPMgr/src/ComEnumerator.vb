' Wraps an enumerator so that a Using block can release what lies behind it. Current, MoveNext and
' Reset pass straight to the wrapped enumerator, and Dispose is the only added step.
' IndexFieldDefinitions.InitDB relies on this to loop over a COM collection and have the
' enumerator freed even if the loop throws.
Imports System.Runtime.InteropServices

Friend Class ComEnumerator
    Implements IEnumerator
    Implements IDisposable

    Private enumerator As IEnumerator

    Public Sub New(ByVal enumerator As IEnumerator)
        Me.enumerator = enumerator
    End Sub

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Return enumerator.Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        Return enumerator.MoveNext()
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        enumerator.Reset()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only a COM collection's enumerator (an ICustomAdapter) has a COM object behind it.
        Dim adapter As ICustomAdapter = TryCast(enumerator, ICustomAdapter)
        If adapter IsNot Nothing Then Marshal.FinalReleaseComObject(adapter.GetUnderlyingObject())
    End Sub

End Class
