''' <summary>
''' Describes a lookup table by name and owner, with its columns held in a dictionary keyed by
''' column name and the name of the column used for matching. The Columns dictionary is returned
''' directly, so callers add, look up and enumerate columns on the same instance.
''' </summary>
Friend Class DbValTable : Implements IDbVal

  Private m_strName As String
  Private m_strOwner As String
  Private m_strMatchColumn As String
  Private m_oColumns As New Dictionary(Of String, DbValColumn)

  Public Property Name() As String Implements IDbVal.Name
    Get
      Return m_strName
    End Get
    Set(ByVal strName As String)
      m_strName = strName
    End Set
  End Property

  Public Property MatchColumn() As String
    Get
      Return m_strMatchColumn
    End Get
    Set(ByVal Column As String)
      m_strMatchColumn = Column
    End Set
  End Property

  Public ReadOnly Property Columns() As Dictionary(Of String, DbValColumn)
    Get
      Return m_oColumns
    End Get
  End Property

  Public Property Owner() As String
    Get
      Return m_strOwner
    End Get
    Set(ByVal value As String)
      m_strOwner = value
    End Set
  End Property

End Class
