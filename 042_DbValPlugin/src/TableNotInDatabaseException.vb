''' <summary>
''' The stored lookup table is not in the database.
''' </summary>
Friend Class TableNotInDatabaseException
    Inherits Exception
    Private m_table As String

    Public Sub New(ByVal message As String, ByVal table As String)
        ' Nothing or an empty message uses the resource text.
        MyBase.New(If(String.IsNullOrEmpty(message), My.Resources.strMissingColumn, message))
        m_table = table
    End Sub

    Public ReadOnly Property Table() As String
        Get
            Return m_table
        End Get
    End Property
End Class
