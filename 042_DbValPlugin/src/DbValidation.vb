' Holds the settings of a database validation function and converts them to and from the XML
' string kept in the plugin data's custom storage. Load parses that string, or applies defaults
' when it is empty, reads the Database child, opens a DbValConnection through OpenConnection and
' then builds the lookup table and its column mappings from the Table child. Store walks the
' reverse path: it writes the attributes, the connection details with the user name and password
' passed through ACUtil, and the columns worth keeping, then stamps a checksum over the result.
' UpdateRuntimeParam rewrites the RuntimeParameter text and checksum of an already stored string.
' Mode must be set before Load, because in runtime mode tables and columns are built straight from
' the XML, while in the other modes they are looked up in the Tables collection that
' OpenConnection fills from the database.
Imports Galtarix.ACConfiguration
Imports Galtarix.RENLETEC.Xml
Imports Galtarix.DBLookup
Imports Galtarix.ValPMgr

Friend Class DbValidation
  Implements IDisposable

  ''' <summary>
  ''' Passed as the second argument to every ACUtil call, both when storing and when loading, so
  ''' values written by StoreDatabase are read back in LoadDatabase with the same value.
  ''' </summary>
  Private Const INIT_STR As String = "INIT_STRING_PLACEHOLDER"
  ''' <summary>
  ''' Direction flags given as the first ACUtil argument: ENCRYPT when storing credentials, DECRYPT
  ''' when loading them.
  ''' </summary>
  Private Const ENCRYPT As Short = 1
  Private Const DECRYPT As Short = 0

  Private m_strName As String
  Private m_strInputIndexField As String
  ''' <summary>
  ''' Current connection, owned by this object; OpenConnection disposes it before replacing it, and
  ''' Dispose releases it.
  ''' </summary>
  Private m_oConnection As DbValConnection
  Private m_bAutoFill As Boolean
  Private m_eTrigger As DorvolinDbValTrigger
  Private m_eNoMatchBehavior As DorvolinDbValNoMatch
  ''' <summary>
  ''' Tables read from the database by OpenConnection in non-runtime modes, keyed by table name;
  ''' LoadTable looks the stored table up here instead of building a new one.
  ''' </summary>
  Private m_oTables As Dictionary(Of String, DbValTable)
  ''' <summary>
  ''' In runtime mode a table built fresh from the XML; in other modes a reference to an entry of
  ''' m_oTables, so column changes made through it also change that entry. Nothing when no table is
  ''' loaded or loading failed.
  ''' </summary>
  Private m_oLookupTable As DbValTable
  ''' <summary>
  ''' Chooses between building tables from XML (runtime) and resolving them against the live
  ''' database (other modes) in LoadTable and OpenConnection.
  ''' </summary>
  Private m_eMode As DorvolinDbValMode

  ''' <summary>
  ''' Kept from Load so that OpenConnection can hand it to each new DbValConnection it creates.
  ''' </summary>
  Private m_oData As IValPluginData
  ' workstation cache
  Private m_nWorkstationCacheResults As Integer
  Private m_nWorkstationCacheTimeout As Integer
  ' service cache
  Private m_nServiceCacheResults As Integer
  Private m_nServiceCacheTimeout As Integer
  Private m_bServiceCacheEnabled As Boolean
  Private m_bWorkstationCacheEnabled As Boolean
  Private m_bServiceCacheUserDefinedTimeout As Boolean
  Private m_bWorkstationCacheUserDefinedTimeout As Boolean
  Private m_lDbChecksum As Integer

  Private m_eMultipleMatchBehavior As DorvolinDbValMultipleMatch

  Private m_bNeverOverwrite As Boolean

  Private m_bApplyToVerification As Boolean

  Private m_bFatalErrorToQC As Boolean

  Private Const m_strXmlValidation As String = "Validation"

  ' Versioning kludge so we can tell if user has altered database connection
  ' in the DB Validation Function Setup window
  Private Const m_strXmlVersion As String = "Version"
  ''' <summary>
  ''' Written by Store on every save; Load does not read it back.
  ''' </summary>
  Private Const m_strXmlVersionValue As String = "1.1"

  Private Const m_strXmlDbChecksum As String = "DbChecksum"

  ' workstation cache elements as StringAttributes
  Private Const m_strXmlWorkstationCacheResults As String = "WorkstationCacheResults"
  Private Const m_strXmlWorkstationCacheTimeout As String = "WorkstationCacheTimeout"
  Private Const m_strXmlWorkstationCacheEnabled As String = "WorkstationCacheEnabled"
  Private Const m_strXmlWorkstationCacheUserDefinedTimeout As String = "WorkstationCacheUserDefinedTimeout"

  ' service cache elements as StringAttributes
  Private Const m_strXmlServiceCacheResults As String = "ServiceCacheResults"
  Private Const m_strXmlServiceCacheTimeout As String = "ServiceCacheTimeout"
  Private Const m_strXmlServiceCacheEnabled As String = "ServiceCacheEnabled"
  Private Const m_strXmlServiceCacheUserDefinedTimeout As String = "ServiceCacheUserDefinedTimeout"

  ' data elements as StringAttributes
  Private Const m_strXmlInputIndexField As String = "InputIndexField"

  ' data elements as BooleanAttributes
  Private Const m_strXmlAutoFill As String = "AutoFill"

  ' data elements as LongAttributes
  Private Const m_strXmlTrigger As String = "Trigger"
  Private Const m_strXmlNoMatch As String = "NoMatch"

  ' New feature "HANDLE MULTIPLE MATCH" elements as LongAttributes
  Private Const m_strXmlMultipleMatch As String = "MultipleMatch"

  Private Const m_strXmlNeverOverwrite As String = "NeverOverwrite"

  Private Const m_strXmlApplyToVerification As String = "ApplyToVerification"

  ' New feature "Fatal Error to QC" elements as LongAttributes
  Private Const m_strXmlFatalErrorToQC As String = "FatalErrorToQC"

  ' elements
  Private Const m_strXmlDatabase As String = "Database"
  Private Const m_strXmlType As String = "Type"
  Private Const m_strXmlConnection As String = "Connection"
  Private Const m_strXmlWorkgroup As String = "Workgroup"
  Private Const m_strXmlUserName As String = "UserName"
  Private Const m_strXmlPassword As String = "Password"
  Private Const m_strXmlUserNameEnc As String = "UserNameEnc"
  Private Const m_strXmlPasswordEnc As String = "PasswordEnc"
  Private Const m_strXmlConnectRemotely As String = "ConnectRemotely"
  Private Const m_strXmlIdentifierQuoteChar As String = "IdentifierQuoteChar"
  Private Const m_strXmlTable As String = "Table"
  Private Const m_strXmlTableOwner As String = "Owner"
  Private Const m_strXmlName As String = "Name"
  Private Const m_strXmlColumns As String = "Columns"
  Private Const m_strXmlColumn As String = "Column"
  Private Const m_strXmlMatch As String = "Match"
  Private Const m_strXmlDisplayOnly As String = "DisplayOnly"
  Private Const m_strXmlIndexField As String = "IndexField"
  Private Const m_strXmlIsNumeric As String = "IsNumeric"
  Private Const m_strXmlIsDate As String = "IsDate"
  Private Const m_strXmlRuntimeParameter As String = "RuntimeParameter"

  ' Since Database table is optional we must make the lookup table element
  ' a member of the global CDbValidation object so that if the user makes
  ' a change to the Database table RADIOBUTTONs the alteration can be
  ' easily detected in WriteSection()...which will then load all of the
  ' table information by calling m_oLookupTable.Load(m_oLookupTableElement)]
  ' The default table name will come from CDbValConnection.InitializeTables()
  Private m_oLookupTableElement As DataElement

  ''' <summary>
  ''' Creates an unopened connection and an empty table map, so Dispose and OpenConnection can
  ''' always dispose m_oConnection without a Nothing check.
  ''' </summary>
  Public Sub New()
    m_oConnection = New DbValConnection
    m_oTables = New Dictionary(Of String, DbValTable)
  End Sub

  Public Property Name() As String
    Get
      Return m_strName
    End Get
    Set(ByVal strName As String)
      m_strName = strName
    End Set
  End Property

  Public Property InputIndexField() As String
    Get
      Return m_strInputIndexField
    End Get
    Set(ByVal input_index_field As String)
      m_strInputIndexField = input_index_field
    End Set
  End Property

  Public ReadOnly Property Connection() As DbValConnection
    Get
      Return m_oConnection
    End Get
  End Property

  Public Property LookupTable() As DbValTable
    Get
      Return m_oLookupTable
    End Get
    Set(ByVal oTable As DbValTable)
      m_oLookupTable = oTable
    End Set
  End Property

  Public ReadOnly Property Tables() As Dictionary(Of String, DbValTable)
    Get
      Return m_oTables
    End Get
  End Property

  Public Property AutoFill() As Boolean
    Get
      Return m_bAutoFill
    End Get
    Set(ByVal fill As Boolean)
      m_bAutoFill = fill
    End Set
  End Property

  Public Property Trigger() As DorvolinDbValTrigger
    Get
      Return m_eTrigger
    End Get
    Set(ByVal nTrigger As DorvolinDbValTrigger)
      m_eTrigger = nTrigger
    End Set
  End Property

  Public Property NoMatchBehavior() As DorvolinDbValNoMatch
    Get
      Return m_eNoMatchBehavior
    End Get
    Set(ByVal nNoMatch As DorvolinDbValNoMatch)
      m_eNoMatchBehavior = nNoMatch
    End Set
  End Property

  Public Property MultipleMatchBehavior() As DorvolinDbValMultipleMatch
    Get
      Return m_eMultipleMatchBehavior
    End Get
    Set(ByVal nMultipleMatch As DorvolinDbValMultipleMatch)
      m_eMultipleMatchBehavior = nMultipleMatch
    End Set
  End Property

  Public Property NeverOverwrite() As Boolean
    Get
      Return m_bNeverOverwrite
    End Get
    Set(ByVal Never_Overwrite As Boolean)
      m_bNeverOverwrite = Never_Overwrite
    End Set
  End Property

  Public Property ApplyToVerification() As Boolean
    Get
      Return m_bApplyToVerification
    End Get
    Set(ByVal Apply_To_Verif As Boolean)
      m_bApplyToVerification = Apply_To_Verif
    End Set
  End Property

  Public Property FatalErrorToQC() As Boolean
    Get
      Return m_bFatalErrorToQC
    End Get
    Set(ByVal Flag As Boolean)
      m_bFatalErrorToQC = Flag
    End Set
  End Property

  ''' <summary>
  ''' Set this before calling Load, LoadLookupTable or OpenConnection; changing it afterwards does
  ''' not rebuild what was already loaded.
  ''' </summary>
  Public Property Mode() As DorvolinDbValMode
    Get
      Return m_eMode
    End Get
    Set(ByVal eMode As DorvolinDbValMode)
      m_eMode = eMode
    End Set
  End Property

  Public Property WorkstationCacheResults() As Integer
    Get
      Return m_nWorkstationCacheResults
    End Get
    Set(ByVal value As Integer)
      m_nWorkstationCacheResults = value
    End Set
  End Property

  Public Property WorkstationCacheTimeout() As Integer
    Get
      Return m_nWorkstationCacheTimeout
    End Get
    Set(ByVal value As Integer)
      m_nWorkstationCacheTimeout = value
    End Set
  End Property

  Public Property WorkstationCacheEnabled() As Boolean
    Get
      Return m_bWorkstationCacheEnabled
    End Get
    Set(ByVal value As Boolean)
      m_bWorkstationCacheEnabled = value
    End Set
  End Property

  Public Property WorkstationCacheUserDefinedTimeout() As Boolean
    Get
      Return m_bWorkstationCacheUserDefinedTimeout
    End Get
    Set(ByVal value As Boolean)
      m_bWorkstationCacheUserDefinedTimeout = value
    End Set
  End Property

  Public Property ServiceCacheResults() As Integer
    Get
      Return m_nServiceCacheResults
    End Get
    Set(ByVal value As Integer)
      m_nServiceCacheResults = value
    End Set
  End Property

  Public Property ServiceCacheTimeout() As Integer
    Get
      Return m_nServiceCacheTimeout
    End Get
    Set(ByVal value As Integer)
      m_nServiceCacheTimeout = value
    End Set
  End Property

  Public Property ServiceCacheEnabled() As Boolean
    Get
      Return m_bServiceCacheEnabled
    End Get
    Set(ByVal value As Boolean)
      m_bServiceCacheEnabled = value
    End Set
  End Property

  Public Property ServiceCacheUserDefinedTimeout() As Boolean
    Get
      Return m_bServiceCacheUserDefinedTimeout
    End Get
    Set(ByVal value As Boolean)
      m_bServiceCacheUserDefinedTimeout = value
    End Set
  End Property

  ''' <summary>
  ''' Either applies defaults (empty storage string) or parses the stored XML into fields and then
  ''' goes on to LoadDatabase, which opens the connection and loads the lookup table. Exceptions
  ''' from the connection or table loading pass out to the caller.
  ''' </summary>
  Public Sub Load(ByVal oData As IValPluginData, ByVal bIgnoreConnectionError As Boolean)
    Dim oDatabaseElement As DataElement

    m_oData = oData
    ' With no stored string, no connection is opened and m_oLookupTable is left as it was.
    If String.IsNullOrEmpty(oData.CustomStorageString) Then
      Call LoadDefaults()
    Else
      Dim oValidationElement As New DataElement(m_strXmlValidation)
      With oValidationElement
        .SetXmlString(oData.CustomStorageString)
        m_strInputIndexField = .GetStringAttribute(m_strXmlInputIndexField)
        m_bAutoFill = .GetBooleanAttribute(m_strXmlAutoFill)
        m_eTrigger = CType(.GetLongAttribute(m_strXmlTrigger), DorvolinDbValTrigger)
        m_eNoMatchBehavior = CType(.GetLongAttribute(m_strXmlNoMatch), DorvolinDbValNoMatch)
        m_eMultipleMatchBehavior = CType(.GetLongAttribute(m_strXmlMultipleMatch), DorvolinDbValMultipleMatch)

        m_bNeverOverwrite = .GetBooleanAttribute(m_strXmlNeverOverwrite)

        m_bApplyToVerification = .GetBooleanAttribute(m_strXmlApplyToVerification)

        m_bFatalErrorToQC = .GetBooleanAttribute(m_strXmlFatalErrorToQC)

        ' The string form is checked first so that an absent attribute falls back to 100 results
        ' and a 60 timeout, while a stored 0 is kept as 0.
        If Len(.GetStringAttribute(m_strXmlWorkstationCacheResults)) > 0 Then
          m_nWorkstationCacheResults = CInt(.GetLongAttribute(m_strXmlWorkstationCacheResults))
        Else
          m_nWorkstationCacheResults = 100
        End If
        If Len(.GetStringAttribute(m_strXmlWorkstationCacheTimeout)) > 0 Then
          m_nWorkstationCacheTimeout = CInt(.GetLongAttribute(m_strXmlWorkstationCacheTimeout))
        Else
          m_nWorkstationCacheTimeout = 60
        End If
        m_bWorkstationCacheEnabled = .GetBooleanAttribute(m_strXmlWorkstationCacheEnabled)
        m_bWorkstationCacheUserDefinedTimeout = .GetBooleanAttribute(m_strXmlWorkstationCacheUserDefinedTimeout)

        If Len(.GetStringAttribute(m_strXmlServiceCacheResults)) > 0 Then
          m_nServiceCacheResults = CInt(.GetLongAttribute(m_strXmlServiceCacheResults))
        Else
          m_nServiceCacheResults = 100
        End If
        If Len(.GetStringAttribute(m_strXmlServiceCacheTimeout)) > 0 Then
          m_nServiceCacheTimeout = CInt(.GetLongAttribute(m_strXmlServiceCacheTimeout))
        Else
          m_nServiceCacheTimeout = 60
        End If
        m_bServiceCacheEnabled = .GetBooleanAttribute(m_strXmlServiceCacheEnabled)
        m_bServiceCacheUserDefinedTimeout = .GetBooleanAttribute(m_strXmlServiceCacheUserDefinedTimeout)

        ' The Database child is passed on unchecked; LoadDatabase reads it without guarding
        ' against Nothing.
        oDatabaseElement = .FindSingleChildElementByName(m_strXmlDatabase)

        Call LoadDatabase(oDatabaseElement)
      End With
    End If
  End Sub

  ''' <summary>
  ''' Resets only the validation settings and cache values; the connection, the table map and the
  ''' lookup table are left untouched.
  ''' </summary>
  Private Sub LoadDefaults()
    m_strName = String.Empty
    m_strInputIndexField = String.Empty
    m_bAutoFill = False
    m_eTrigger = DorvolinDbValTrigger.DorvolinDbValFieldPostProcess
    m_eNoMatchBehavior = DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue
    ' New feature "HANDLE MULTIPLE MATCH"
    m_eMultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchChoose
    m_bNeverOverwrite = False

    m_bApplyToVerification = False

    ' New feature "Fatal Error to QC"
    m_bFatalErrorToQC = False
    ' workstation cache
    m_nWorkstationCacheTimeout = 60
    m_nWorkstationCacheResults = 100
    ' service cache
    m_nServiceCacheTimeout = 60
    m_nServiceCacheResults = 100
    m_lDbChecksum = 0
    'Default value for m_bWorkstationCacheEnabled is FALSE
    m_bWorkstationCacheEnabled = False
    'Default value for m_bWorkstationCacheUserDefinedTimeout is TRUE
    m_bWorkstationCacheUserDefinedTimeout = True
    'Default value for m_bServiceCacheEnabled is FALSE
    m_bServiceCacheEnabled = False
    'Default value for m_bServiceCacheUserDefinedTimeout is TRUE
    m_bServiceCacheUserDefinedTimeout = True
  End Sub

  ''' <summary>
  ''' Reads the connection settings, opens the connection, then loads the lookup table; the order
  ''' matters because both the table lookup and the column loading go through the newly opened
  ''' connection.
  ''' </summary>
  Private Sub LoadDatabase(ByRef oDatabaseElement As DataElement)
    Dim eType As DorvolinDbType
    Dim strConnection As String
    Dim strUserName As String
    Dim strPassword As String
    Dim strWorkgroup As String
    Dim bConnectRemotely As Boolean
    Dim oACUtil As New ACConfigUtil

    With oDatabaseElement
      eType = CType(.GetLongAttribute(m_strXmlType), DorvolinDbType)
      strConnection = .GetStringAttribute(m_strXmlConnection)
      strWorkgroup = .GetStringAttribute(m_strXmlWorkgroup)

      ' ACUtil decodes the UserNameEnc and PasswordEnc attributes; if a result is empty the plain
      ' UserName or Password attribute is used instead, so sections that store only plain
      ' credentials still load.
      strUserName = oACUtil.ACUtil(DECRYPT, INIT_STR, .GetStringAttribute(m_strXmlUserNameEnc))
      strPassword = oACUtil.ACUtil(DECRYPT, INIT_STR, .GetStringAttribute(m_strXmlPasswordEnc))
      If Len(strUserName) < 1 Then
        strUserName = .GetStringAttribute(m_strXmlUserName)
      End If
      If Len(strPassword) < 1 Then
        strPassword = .GetStringAttribute(m_strXmlPassword)
      End If
      bConnectRemotely = .GetBooleanAttribute(m_strXmlConnectRemotely)
    End With

    ' Since Database table is optional we must make the lookup table element
    ' a member of the global CDbValidation object so that if the user makes
    ' a change to the Database table RADIOBUTTONs the alteration can be
    ' easily detected in WriteSection()...which will then load all of the
    ' table information by calling m_oLookupTable.Load(m_oLookupTableElement)]
    ' The default table name will come from CDbValConnection.InitializeTables()
    m_oLookupTableElement = oDatabaseElement.FindSingleChildElementByName(m_strXmlTable)

    ' Replaces m_oConnection with a new instance, so anything set on the old connection is lost
    ' from here on.
    OpenConnection(eType, strConnection, strWorkgroup, strUserName, strPassword)

    ' Must follow OpenConnection; set earlier, it would land on the connection that OpenConnection
    ' disposes.
    m_oConnection.ConnectRemotely = bConnectRemotely

    ' Runs only after the table element has been captured above and the new connection exists.
    LoadLookupTable()

  End Sub

  ''' <summary>
  ''' Can be called again later, for example after the connection changes; it does nothing when the
  ''' connection is not valid or the stored section had no Table element.
  ''' </summary>
  Public Sub LoadLookupTable()
    If m_oConnection.IsValid And (Not m_oLookupTableElement Is Nothing) Then
      LoadTable(m_oLookupTableElement)
    End If
  End Sub

  ''' <summary>
  ''' Builds or fills m_oLookupTable from a Table element. A missing table or any unexpected error
  ''' clears m_oLookupTable and is rethrown at once. A missing column is remembered and thrown only
  ''' after every other column has been applied.
  ''' </summary>
  Private Sub LoadTable(ByRef oTableElement As DataElement)
    Dim bDisplayOnly As Boolean
    Dim oColumn As DbValColumn
    Dim colException As ColumnNotFoundException = Nothing

    ' The Database table is optional so don't complain
    ' if this function is called with "Nothing" for oTableElement
    Try
      Dim oColumnElement As DataElement
      Dim oNewColumn As DbValColumn
      Dim colColumnElements As List(Of DataElement)
      Dim oColumnsElement As DataElement
      Dim strColumnName As String
      Dim strTableName As String

      strTableName = oTableElement.GetStringAttribute(m_strXmlName)

      ' Runtime: a new table object is made from the stored name and owner, and nothing is checked
      ' against the database.
      If (m_eMode = DorvolinDbValMode.DorvolinDbValModeRuntime) Then
        m_oLookupTable = New DbValTable
        m_oLookupTable.Name = strTableName
        m_oLookupTable.Owner = oTableElement.GetStringAttribute(m_strXmlTableOwner)
      Else
        ' During setup we will be populating existing table
        If Not m_oTables.TryGetValue(strTableName, m_oLookupTable) Then
          ' In setup the stored table must be one that OpenConnection found; otherwise loading
          ' stops here and the outer handler clears m_oLookupTable.
          Throw New TableNotInDatabaseException(Nothing, strTableName)
        End If
      End If

      ' The Columns child is used unchecked; a Table element without one makes the outer handler
      ' clear the table and rethrow.
      oColumnsElement = oTableElement.FindSingleChildElementByName(m_strXmlColumns)

      colColumnElements = oColumnsElement.FindAllChildElementsByName(m_strXmlColumn)

      ' Each Column element supplies a name, optional DisplayOnly, IndexField and Match flags,
      ' and, in runtime, IsNumeric and IsDate (both False when absent).
      For Each oColumnElement In colColumnElements
        With oColumnElement

          strColumnName = .GetStringAttribute(m_strXmlName)

          Try
            If (m_eMode = DorvolinDbValMode.DorvolinDbValModeRuntime) Then
              oNewColumn = New DbValColumn
              oNewColumn.Name = strColumnName
              oNewColumn.IsNumeric = .GetBooleanAttribute(m_strXmlIsNumeric, False)
              oNewColumn.IsDate = .GetBooleanAttribute(m_strXmlIsDate, False)
              ' A repeated column name makes Add throw an ArgumentException, which the inner
              ' handler does not catch, so it reaches the outer handler and clears the table.
              m_oLookupTable.Columns.Add(strColumnName, oNewColumn)
              oColumn = oNewColumn
            Else
              ' During setup we will be populating existing table
              If m_oLookupTable.Columns.Count = 0 Then
                ' Columns are read from the database only once, on the first stored column, and
                ' only when the table has none yet; later iterations reuse them.
                m_oConnection.LoadColumns(m_oLookupTable)
              End If
              ' Indexing by a name the table does not have raises KeyNotFoundException, which the
              ' handler below turns into a column-not-found error.
              oColumn = m_oLookupTable.Columns(strColumnName)
            End If
          Catch ex As KeyNotFoundException
            ' Only the first missing column is reported. For stored columns A, X, Y, B where X and
            ' Y are gone, A and B are still mapped and the thrown exception names X.
            If colException Is Nothing Then
              colException = New ColumnNotFoundException(Nothing, strColumnName, ex)
            End If
            Continue For
          End Try

          bDisplayOnly = .GetBooleanAttribute(m_strXmlDisplayOnly, False)

          With oColumn

            ' Setting True here also clears any index field through RemoveMapping, so a
            ' display-only column keeps no mapping.
            .DisplayOnly = bDisplayOnly

            If Not bDisplayOnly Then
              ' A mapped column whose element has no IndexField gets an empty string, which
              ' IsMapped treats as unmapped.
              .IndexField = oColumnElement.GetStringAttribute(m_strXmlIndexField, "")
            End If

            ' If several columns carry Match, the last one read becomes the match column.
            If oColumnElement.GetBooleanAttribute(m_strXmlMatch, False) Then
              m_oLookupTable.MatchColumn = strColumnName
            End If

          End With

        End With
      Next oColumnElement
    Catch ex As Exception
      ' Dropping the reference means callers see no lookup table rather than a half-built one; in
      ' setup the entry in m_oTables keeps whatever column settings were already applied.
      m_oLookupTable = Nothing
      Throw
    End Try
    ' Thrown outside the Try so that m_oLookupTable stays set with the columns that were found.
    If Not colException Is Nothing Then
      Throw colException
    End If
  End Sub

  ''' <summary>
  ''' Serializes the settings, connection and lookup table into the string that Load reads back. The
  ''' name and m_lDbChecksum are not written.
  ''' </summary>
  Public Function Store() As String

    Dim oValidationElement As New DataElement(m_strXmlValidation)
    Dim oDatabaseElement As DataElement
    Dim oDbLookupMgr As New DBLookupMgr()

    With oValidationElement
      .SetStringAttribute(m_strXmlInputIndexField, m_strInputIndexField)
      .SetBooleanAttribute(m_strXmlAutoFill, m_bAutoFill)
      .SetLongAttribute(m_strXmlTrigger, CType(m_eTrigger, Long))
      .SetLongAttribute(m_strXmlNoMatch, CType(m_eNoMatchBehavior, Long))
      .SetLongAttribute(m_strXmlMultipleMatch, CType(m_eMultipleMatchBehavior, Long))
      .SetBooleanAttribute(m_strXmlApplyToVerification, m_bApplyToVerification)
      .SetBooleanAttribute(m_strXmlNeverOverwrite, m_bNeverOverwrite)
      .SetBooleanAttribute(m_strXmlFatalErrorToQC, m_bFatalErrorToQC)
      ' Add version attribute
      .SetStringAttribute(m_strXmlVersion, m_strXmlVersionValue)

      'Save workstation cache paramteres
      .SetLongAttribute(m_strXmlWorkstationCacheResults, CType(m_nWorkstationCacheResults, Long))
      .SetLongAttribute(m_strXmlWorkstationCacheTimeout, CType(m_nWorkstationCacheTimeout, Long))
      .SetBooleanAttribute(m_strXmlWorkstationCacheEnabled, m_bWorkstationCacheEnabled)
      .SetBooleanAttribute(m_strXmlWorkstationCacheUserDefinedTimeout, m_bWorkstationCacheUserDefinedTimeout)

      'Save service cache paramteres
      .SetLongAttribute(m_strXmlServiceCacheResults, CType(m_nServiceCacheResults, Long))
      .SetLongAttribute(m_strXmlServiceCacheTimeout, CType(m_nServiceCacheTimeout, Long))
      .SetBooleanAttribute(m_strXmlServiceCacheEnabled, m_bServiceCacheEnabled)
      .SetBooleanAttribute(m_strXmlServiceCacheUserDefinedTimeout, m_bServiceCacheUserDefinedTimeout)

      ' First set the DbChecksum to zero and then calculate the real
      ' checksum for the DBVal section as whole.
      .SetLongAttribute(m_strXmlDbChecksum, CType(0, Long))

      ' The database subtree has to be in place before the checksum is calculated, because the
      ' checksum is computed over the full XML including it.
      oDatabaseElement = .CreateChildElement(m_strXmlDatabase)

      StoreDatabase(oDatabaseElement)

      '  Now calculate the real checksum and set it
      .SetLongAttribute(m_strXmlDbChecksum, CType(oDbLookupMgr.GenerateChecksum(oValidationElement.GetXmlString(False), m_strXmlDbChecksum), Long))

      ' The returned string already carries the final checksum value set just above.
      Return .GetXmlString(False)

    End With

  End Function

  ''' <summary>
  ''' Works on the given XML string rather than on this object's fields: it sets the
  ''' RuntimeParameter child's text, creating the child when absent, and recomputes DbChecksum so it
  ''' matches the changed content.
  ''' </summary>
  Public Function UpdateRuntimeParam(ByVal strXml As String, ByVal strParam As String) As String

    Dim oValidationElement As New DataElement()
    Dim oDbLookupMgr As New DBLookupMgr()
    Dim oRuntimeParameterElement As DataElement

    oValidationElement.SetXmlString(strXml)
    ' FindChildElementByName can yield Nothing or a null element, and both cases are handled below
    ' by creating the child.
    oRuntimeParameterElement = oValidationElement.FindChildElementByName(m_strXmlRuntimeParameter)

    If oRuntimeParameterElement Is Nothing OrElse _
       oRuntimeParameterElement.IsNull Then
      oRuntimeParameterElement = oValidationElement.CreateChildElement(m_strXmlRuntimeParameter)
    End If

    ' Replaces any earlier parameter text instead of adding a second element.
    oRuntimeParameterElement.ElementText = strParam

    ' Done after the text is set, so the new checksum covers the updated parameter.
    oValidationElement.SetLongAttribute( _
        m_strXmlDbChecksum, CType( _
            oDbLookupMgr.GenerateChecksum(oValidationElement.GetXmlString(), m_strXmlDbChecksum), Long))

    Return oValidationElement.GetXmlString()

  End Function

  ''' <summary>
  ''' Writes the connection settings and a Table child; only the encoded user name and password are
  ''' written, so the plain UserName and Password attributes that Load falls back to are never
  ''' produced here.
  ''' </summary>
  Private Sub StoreDatabase(ByRef oDatabaseElement As DataElement)
    Dim oACUtil As New ACConfigUtil

    With oDatabaseElement
      .SetLongAttribute(m_strXmlType, CType(m_oConnection.DatabaseType, Long))
      .SetStringAttribute(m_strXmlConnection, m_oConnection.Name)
      .SetStringAttribute(m_strXmlWorkgroup, m_oConnection.WorkgroupFilename)

      ' Encrypt the User Name and Password before storing them
      .SetStringAttribute(m_strXmlUserNameEnc, oACUtil.ACUtil(ENCRYPT, INIT_STR, m_oConnection.UserName))
      ' The same ACUtil call with the ENCRYPT flag as the user name; LoadDatabase reverses it with
      ' DECRYPT.
      .SetStringAttribute(m_strXmlPasswordEnc, oACUtil.ACUtil(ENCRYPT, INIT_STR, m_oConnection.Password))
      .SetBooleanAttribute(m_strXmlConnectRemotely, m_oConnection.ConnectRemotely)
      ' Always writes a double-quote character; Load does not read this attribute.
      .SetStringAttribute(m_strXmlIdentifierQuoteChar, """")

      Dim oTableElement As DataElement

      ' The Table child is always created; StoreTable leaves it empty when there is no lookup
      ' table.
      oTableElement = .CreateChildElement(m_strXmlTable)

      StoreTable(oTableElement)

    End With

  End Sub

  ''' <summary>
  ''' Writes the lookup table's name, owner and only the columns worth keeping; nothing is written
  ''' when m_oLookupTable is Nothing.
  ''' </summary>
  Private Sub StoreTable(ByRef oTableElement As DataElement)
    Dim bDisplayOnly As Boolean
    Dim oColumnElement As DataElement

    If (Not (m_oLookupTable Is Nothing)) Then

      With oTableElement
        .SetStringAttribute(m_strXmlName, m_oLookupTable.Name)
        .SetStringAttribute(m_strXmlTableOwner, m_oLookupTable.Owner)

        Dim oColumnsElement As DataElement

        oColumnsElement = .CreateChildElement(m_strXmlColumns)

        Dim oColumn As DbValColumn

        ' Columns come out in the dictionary's enumeration order.
        For Each oColumn In m_oLookupTable.Columns.Values
          With oColumn
            ' Despite its name, this local is True only for the match column.
            bDisplayOnly = (.Name = m_oLookupTable.MatchColumn)
            ' A column is written when it is the match column, mapped or display-only; any other
            ' column is omitted. For match column Id, column Name mapped to CustName and unused
            ' Notes, only Id and Name are written.
            If bDisplayOnly Or .IsMapped Or .DisplayOnly Then

              oColumnElement = oColumnsElement.CreateChildElement(m_strXmlColumn)

              oColumnElement.SetStringAttribute(m_strXmlName, .Name)
              If .IsMapped Then
                oColumnElement.SetStringAttribute(m_strXmlIndexField, .IndexField)
              End If
              If .DisplayOnly Then
                oColumnElement.SetBooleanAttribute(m_strXmlDisplayOnly, True)
              End If
              If bDisplayOnly Then
                oColumnElement.SetBooleanAttribute(m_strXmlMatch, True)
                ' IsNumeric and IsDate are written only for the match column, so after a runtime
                ' reload every other column has both False.
                If .IsNumeric Then
                  oColumnElement.SetBooleanAttribute(m_strXmlIsNumeric, True)
                End If
                If .IsDate Then
                  oColumnElement.SetBooleanAttribute(m_strXmlIsDate, True)
                End If

              End If

            End If
          End With
        Next

      End With

    End If


  End Sub

  ''' <summary>
  ''' Disposes the current connection, opens a new one with the plugin data from Load, and in
  ''' non-runtime modes reads the database's tables into m_oTables for LoadTable to resolve against.
  ''' Call Load first so m_oData is set.
  ''' </summary>
  Public Sub OpenConnection(ByVal eType As DorvolinDbType, ByVal strConnection As String, _
                            ByVal strWorkgroup As String, _
                            ByVal strUserName As String, ByVal strPassword As String)

    ' Runs before the replacement is created, so the old connection is released even if the
    ' constructor below throws, and m_oConnection then still points to the disposed one.
    m_oConnection.Dispose()

    ' Uses m_oData as stored by Load; it is Nothing if this runs before Load.
    m_oConnection = New DbValConnection(m_oData, eType, strConnection, strWorkgroup, strUserName, strPassword)

    Dim strKey As String
    strKey = m_oConnection.Key
    ' If Step 2 runs in SIMULATION or RUNTIME mode the OpenDB call is mainly to get the table and columns
    '  For SIMULATION and RUNTIME we are not going to populate (or cache) the Tables collection...
    '  instead we will just call LoadTables() to load the lookup table
    If m_eMode <> DorvolinDbValMode.DorvolinDbValModeRuntime Then
      ' we only want to show the wait dialog in Setup mode
      ' but we want to add the database connection to the list of 
      ' used connections regardless of the mode
      If (m_eMode = DorvolinDbValMode.DorvolinDbValModeSetup) Then
        ' The wait dialog is shown owned by the currently active window while the tables load.
        Dim wdMod As Wait = New Wait()
        Try
          wdMod.Show(UnsafeNativeMethods.GetActiveWindow)
          ' Tables are added to the existing m_oTables map, which is not cleared here.
          m_oConnection.LoadTables(m_oTables)
        Finally
          If (Not wdMod Is Nothing) Then
            wdMod.Dispose()
          End If
        End Try
      Else
        If m_eMode <> DorvolinDbValMode.DorvolinDbValModeRuntime Then
          m_oConnection.LoadTables(m_oTables)
        End If
      End If
    End If


  End Sub

  ''' <summary>
  ''' Disposes only the current connection; tables and columns need no cleanup.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    m_oConnection.Dispose()
  End Sub

End Class
