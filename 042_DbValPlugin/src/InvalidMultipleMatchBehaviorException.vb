Friend Class InvalidMultipleMatchBehaviorException
    Inherits Exception
    Public Sub New()
        Me.New(Nothing, Nothing)
    End Sub

    Public Sub New(ByVal message As String)
        Me.New(message, Nothing)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)

        ' Base + 7 of DorvolinDbValResource (&H80042328), a value that enum does not name.
        HResult = &H8004232F
    End Sub
End Class
