' Gives the partial application class an empty public constructor.
Namespace My
    Partial Friend Class MyApplication

        Public Sub New()
        End Sub
    End Class
End Namespace
