''' <summary>
''' A stored column is not in the lookup table.
''' </summary>
Friend Class ColumnNotFoundException
    Inherits Exception
    Private m_column As String

    Public Sub New(ByVal message As String, ByVal column As String, ByVal innerException As Exception)
        ' Nothing or an empty message uses the resource text.
        MyBase.New(If(String.IsNullOrEmpty(message), My.Resources.strMissingColumn, message), innerException)
        m_column = column
    End Sub

    Public ReadOnly Property Column() As String
        Get
            Return m_column
        End Get
    End Property
End Class
