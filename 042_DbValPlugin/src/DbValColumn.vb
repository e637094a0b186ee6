''' <summary>
''' Describes one column of a lookup table: its name, whether its values are numeric or dates, and
''' the index field it is mapped to. A column counts as mapped only when it has a non-empty index
''' field and is not display-only. Setting DisplayOnly to True also clears the index field through
''' RemoveMapping, so a display-only column never keeps an earlier mapping, and IsMapped stays False
''' for it even if IndexField is set again later.
''' </summary>
Friend Class DbValColumn : Implements IDbVal

  Private m_strName As String
  Private m_strIndexField As String
  Private m_bDisplayOnly As Boolean
  Private m_bIsNumeric As Boolean
  Private m_bIsDate As Boolean

  Public Property Name() As String Implements IDbVal.Name
    Get
      Return m_strName
    End Get
    Set(ByVal strName As String)
      m_strName = strName
    End Set
  End Property

  Public Property DisplayOnly() As Boolean
    Get
      Return m_bDisplayOnly
    End Get
    Set(ByVal bDisplayOnly As Boolean)
      m_bDisplayOnly = bDisplayOnly
      If bDisplayOnly Then
        Call RemoveMapping()
      End If
    End Set
  End Property

  Public Property IndexField() As String
    Get
      Return m_strIndexField
    End Get
    Set(ByVal strIndexField As String)
      m_strIndexField = strIndexField
    End Set
  End Property

  Public ReadOnly Property IsMapped() As Boolean
    Get
      Return (Not String.IsNullOrEmpty(m_strIndexField)) And (Not m_bDisplayOnly)
    End Get
  End Property

  Public Property IsNumeric() As Boolean
    Get
      Return m_bIsNumeric
    End Get
    Set(ByVal bIsNumeric As Boolean)
      m_bIsNumeric = bIsNumeric
    End Set
  End Property

  Public Property IsDate() As Boolean
    Get
      Return m_bIsDate
    End Get
    Set(ByVal bIsDate As Boolean)
      m_bIsDate = bIsDate
    End Set
  End Property

  Public Sub RemoveMapping()
    m_strIndexField = Nothing
  End Sub

End Class
