' Wraps one database connection, chosen by DorvolinDbType, and reads its schema into table and
' column objects for validation lookups. The parameterized constructor builds a connection string,
' either for the Jet OLE DB provider or for an ODBC DSN, then picks the matching DbProviderFactory
' and creates a single connection that every later call reuses. LoadTables fills a dictionary of
' DbValTable keyed by name from the Tables and Views schemas. For non-Access types it also adds
' aliases through a separate ADODB connection. LoadColumns fills one table's columns and flags the
' numeric and date ones, and both loaders open the shared connection and close it again before
' returning.
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Runtime.InteropServices

Imports ADODB

Imports Galtarix.RENLETEC.Xml
Imports Galtarix.ValPMgr

Imports DBLookup

Friend Class DbValConnection : Implements IDisposable

    Private Const cm_lAccessPwdLen As Integer = 14

    ''' <summary>
    ''' Built once in the parameterized constructor; changing Name, UserName, Password or
    ''' WorkgroupFilename afterwards does not rebuild it or touch the existing connection.
    ''' </summary>
    Private m_strConnectionString As String
    Private m_eType As modEnums.DorvolinDbType = DorvolinDbType.DorvolinDbTypeAccess
    Private m_strName As String
    Private m_strWorkgroup As String
    ''' <summary>
    ''' Only survives with the parameterless constructor; the parameterized one overwrites it, even
    ''' with Nothing.
    ''' </summary>
    Private m_strUserName As String = "Admin"
    Private m_strPassword As String
    Private m_bConnectRemotely As Boolean

    Public Property DatabaseType() As DorvolinDbType
        Get
            Return m_eType
        End Get
        Set(ByVal value As DorvolinDbType)
            m_eType = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal value As String)
            m_strName = value
        End Set
    End Property

    Public Property WorkgroupFilename() As String
        Get
            Return m_strWorkgroup
        End Get
        Set(ByVal value As String)
            m_strWorkgroup = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return m_strUserName
        End Get
        Set(ByVal value As String)
            m_strUserName = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return m_strPassword
        End Get
        Set(ByVal value As String)
            m_strPassword = value
        End Set
    End Property

    Public Property ConnectRemotely() As Boolean
        Get
            Return m_bConnectRemotely
        End Get
        Set(ByVal value As Boolean)
            m_bConnectRemotely = value
        End Set
    End Property

    Public ReadOnly Property IsValid() As Boolean
        Get
            ' True only after the parameterized constructor has created the connection.
            Return (dbConnection IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property Key() As String
        Get
            ' Serializes the type and the four string settings as attributes of one element, so
            ' the returned XML reflects exactly these five values.
            Dim oKeyElement As New DataElement("Key")

            oKeyElement.SetLongAttribute("Type", CLng(m_eType))
            oKeyElement.SetStringAttribute("Name", m_strName)
            oKeyElement.SetStringAttribute("Workgroup", m_strWorkgroup)
            oKeyElement.SetStringAttribute("UserName", m_strUserName)
            oKeyElement.SetStringAttribute("Password", m_strPassword)

            Return oKeyElement.GetXmlString(False)
        End Get
    End Property

    Private m_oData As IValPluginData
    Private dbConnection As DbConnection
    Private dbFactory As DbProviderFactory

    ''' <summary>
    ''' Leaves dbConnection and dbFactory as Nothing, so IsValid is False and the load and command
    ''' methods have no connection to use.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal oData As IValPluginData,
                   ByVal eType As DorvolinDbType,
                   ByVal strConnection As String,
                   ByVal strWorkgroup As String,
                   ByVal strUserName As String,
                   ByVal strPassword As String)

        m_oData = oData
        m_eType = eType
        m_strName = strConnection
        m_strWorkgroup = strWorkgroup
        m_strUserName = strUserName
        m_strPassword = strPassword

        If m_eType = DorvolinDbType.DorvolinDbTypeAccess Then
            dbFactory = System.Data.OleDb.OleDbFactory.Instance

            ' For example a name of "db.mdb" with user "Admin" and no workgroup or password gives
            ' "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=db.mdb;Mode=Read;User ID=Admin".
            m_strConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;" &
            "Data Source={0};" &
            "Mode=Read;" &
            "User ID={1}", m_strName, m_strUserName)

            If Not String.IsNullOrEmpty(m_strWorkgroup) Then
                m_strConnectionString = m_strConnectionString & ";Jet OLEDB:System Database=" & m_strWorkgroup
            End If
            If Not String.IsNullOrEmpty(m_strPassword) Then
                m_strConnectionString = m_strConnectionString & ";Password=" & m_strPassword
            End If
        Else ' Reserved for ODBC type databases (SQLServer, Oracle, etc.)
            dbFactory = System.Data.Odbc.OdbcFactory.Instance

            ' For example DSN "Sales" with user "u" and an empty password gives "DSN=Sales;uid=u";
            ' empty parts are left out entirely.
            m_strConnectionString = "DSN=" & m_strName
            If Not String.IsNullOrEmpty(m_strUserName) Then
                m_strConnectionString = m_strConnectionString & ";uid=" & m_strUserName
            End If
            If Not String.IsNullOrEmpty(m_strPassword) Then
                m_strConnectionString = m_strConnectionString & ";pwd=" & m_strPassword
            End If
        End If

        dbConnection = dbFactory.CreateConnection()
        dbConnection.ConnectionString = m_strConnectionString
    End Sub

    Public Sub LoadTables(ByRef oTableCollection As Dictionary(Of String, DbValTable))
        ' Cleared before opening, so if Open fails the caller is left with an empty dictionary.
        oTableCollection.Clear()

        Try
            dbConnection.Open()

            ' Query for regular tables that may contain some validation data
            Using oTables As DataTable = dbConnection.GetSchema("Tables")
                ' Tables are read before views, and ExtractTableInfo keeps the first entry per
                ' name, so a table wins over a view with the same name.
                ExtractTableInfo(oTableCollection, oTables)
            End Using

            ' Query for views that may contain some validation data
            Using oViews As DataTable = dbConnection.GetSchema("Views")
                ExtractTableInfo(oTableCollection, oViews)
            End Using

            If DatabaseType <> DorvolinDbType.DorvolinDbTypeAccess Then
                ' Runs while dbConnection is still open, but uses its own ADO connection built
                ' from the same string.
                AppendAliases(oTableCollection)
            End If

        Finally
            ' Closing in Finally keeps the shared connection closed even when schema reading
            ' throws, such as from GetTableName.
            dbConnection.Close()
        End Try
    End Sub

    Private Function GetTableType(ByVal oDataTable As DataTable, ByVal tableRow As DataRow) As String
        If oDataTable.Columns.Contains("TABLE_TYPE") Then
            Return CStr(tableRow.Item("TABLE_TYPE"))
        Else
            ' Used when the schema table lacks TABLE_TYPE but has a column named "4"; with
            ' neither, the empty result passes every type check in the filters, so the row is
            ' kept.
            If oDataTable.Columns.Contains("4") Then
                Return CStr(tableRow.Item("4"))
            Else
                Return String.Empty
            End If
        End If
    End Function

    Private Function GetTableName(ByVal oDataTable As DataTable, ByVal tableRow As DataRow) As String
        If oDataTable.Columns.Contains("TABLE_NAME") Then
            Return CStr(tableRow.Item("TABLE_NAME"))
        Else
            ' Same fallback pattern as GetTableType, but a missing name aborts the whole
            ' LoadTables call instead of guessing.
            If oDataTable.Columns.Contains("3") Then
                Return CStr(tableRow.Item("3"))
            Else
                ' I don't think we should be able to get here, but just in case.
                Throw New Exception(My.Resources.strCannotExtractTableName)
            End If
        End If
    End Function

    Private Sub ExtractTableInfo(ByRef oTableCollection As Dictionary(Of String, DbValTable), _
                                 ByRef oDataTable As DataTable)
        For Each r As DataRow In oDataTable.Rows
            Dim strType As String = GetTableType(oDataTable, r)
            Dim strName As String = GetTableName(oDataTable, r)

            ' Skips the three excluded type strings and any name containing "=", so such rows
            ' never reach the dictionary.
            If strType <> "SYSTEM TABLE" AndAlso _
               strType <> "SYSTEM VIEW" AndAlso _
               strType <> "ACCESS TABLE" AndAlso _
               Not strName.Contains("=") Then

                Dim oTable As New DbValTable()
                oTable.Name = strName

                Dim oOwnerName As Object
                ' The owner column is looked up under three possible names in order; if none
                ' exists, or the value is DBNull, Owner becomes an empty string.
                If oDataTable.Columns.Contains("TABLE_SCHEMA") Then
                    oOwnerName = r.Item("TABLE_SCHEMA")
                ElseIf oDataTable.Columns.Contains("TABLE_SCHEM") Then
                    oOwnerName = r.Item("TABLE_SCHEM")
                ElseIf oDataTable.Columns.Contains("2") Then
                    oOwnerName = r.Item("2")
                Else
                    oOwnerName = DBNull.Value
                End If

                If Convert.IsDBNull(oOwnerName) Then
                    oTable.Owner = String.Empty
                Else
                    oTable.Owner = oOwnerName.ToString
                End If

                ' Keyed by name only, so two objects with the same name under different owners
                ' keep only the first seen.
                If Not oTableCollection.ContainsKey(oTable.Name) Then
                    oTableCollection.Add(oTable.Name, oTable)
                End If
            End If
        Next
    End Sub

    ' This is not an optimal solution as it will load the entire schema to load only the table aliases.
    ' Unfortunately, .NET does not provide such a function in the DbConnection.GetSchema() call, unlike
    ' ADODB.Connection().OpenSchema().  As a result, we need to use a COM interop to load the schema for
    ' aliases, at least until the next version of .NET does include aliases as part of db.GetSchema("Tables").
    Private Sub AppendAliases(ByRef oTableCollection As Dictionary(Of String, DbValTable))
        ' ADODB is used here because its OpenSchema returns the alias rows used below, and it
        ' needs its own connection opened with m_strConnectionString.
        Dim dbADOConnection As New ADODB.ConnectionClass
        Dim rtsTables As Recordset = Nothing
        Dim viewTables As Recordset = Nothing
        Dim bConnectionOpen As Boolean = False

        Try
            ' A COMException anywhere in this block is swallowed, and entries already added from
            ' the tables recordset stay in the dictionary.
            dbADOConnection.ConnectionString = m_strConnectionString
            dbADOConnection.Open()
            bConnectionOpen = True

            ' Query for regular table aliases that may contain some validation data
            rtsTables = dbADOConnection.OpenSchema(SchemaEnum.adSchemaTables)
            ExtractAliasesInfo(oTableCollection, rtsTables)

            ' Query for view aliases that may contain some validation data
            viewTables = dbADOConnection.OpenSchema(SchemaEnum.adSchemaViews)
            ExtractAliasesInfo(oTableCollection, viewTables)

        Catch ex As System.Runtime.InteropServices.COMException
            ' Potential odbc library error: ignore it since it is most likely due to a stored procedure alias.
        Finally
            ' Each recordset is released only if it was actually assigned and is a COM object,
            ' since either OpenSchema may have failed first.
            If Not rtsTables Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(rtsTables) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(rtsTables)
            End If
            If Not viewTables Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(viewTables) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(viewTables)
            End If
            ' The flag keeps Close from running on a connection whose Open failed.
            If bConnectionOpen Then
                dbADOConnection.Close()
            End If
            If Runtime.InteropServices.Marshal.IsComObject(dbADOConnection) Then Runtime.InteropServices.Marshal.ReleaseComObject(dbADOConnection)
        End Try
    End Sub

    Private Sub ExtractAliasesInfo(ByRef oTableCollection As Dictionary(Of String, DbValTable), ByRef oTables As Recordset)
        ' Applies the same type and "=" filters and first-wins rule as ExtractTableInfo, but walks
        ' an ADO recordset instead of a DataTable.
        oTables.MoveFirst()
        While Not oTables.EOF
            Dim tableType As String = oTables.Fields("TABLE_TYPE").Value.ToString
            Dim tableName As String = oTables.Fields("TABLE_NAME").Value.ToString

            If tableType <> "SYSTEM TABLE" AndAlso _
               tableType <> "SYSTEM VIEW" AndAlso _
               tableType <> "ACCESS TABLE" AndAlso _
               Not tableName.Contains("=") Then

                Dim oTable As New DbValTable()
                oTable.Name = tableName

                ' Scanning the field collection rather than indexing by name lets a recordset
                ' without either schema field fall back to an empty owner.
                Dim oOwnerName As Object = DBNull.Value
                Dim field As ADODB.Field
                For Each field In oTables.Fields
                    If field.Name = "TABLE_SCHEM" Or field.Name = "TABLE_SCHEMA" Then
                        oOwnerName = field.Value
                        Exit For
                    End If
                Next

                If Convert.IsDBNull(oOwnerName) Then
                    oTable.Owner = String.Empty
                Else
                    oTable.Owner = oOwnerName.ToString
                End If

                If Not oTableCollection.ContainsKey(oTable.Name) Then
                    oTableCollection.Add(oTable.Name, oTable)
                End If
            End If

            ' Must also run for filtered rows; otherwise the loop would never reach EOF.
            oTables.MoveNext()
        End While
    End Sub

    Public Sub LoadColumns(ByRef oTable As DbValTable)
        Try
            dbConnection.Open()

            ' The Columns restriction order is catalog, schema, table, column; only the table slot
            ' is set, so same-named tables under different owners all contribute rows.
            Dim oRestrictions(3) As String
            oRestrictions(2) = oTable.Name
            ' Cleared only after Open succeeds, so a failed Open leaves the previous columns in
            ' place.
            oTable.Columns.Clear()

            ' DATA_TYPE is the provider's type code: ODBC's SQL type, which the data types name as
            ' SQLType, or the OLE DB type, their ProviderDbType. Its .NET type comes from there.
            Using oColumns As DataTable = dbConnection.GetSchema("COLUMNS", oRestrictions),
                  oDataTypes As DataTable = dbConnection.GetSchema("DataTypes")
                Dim strTypeCode As String = If(oDataTypes.Columns.Contains("SQLType"), "SQLType", "ProviderDbType")
                For Each r As DataRow In oColumns.Rows
                    Dim oColumn As String = CStr(r.Item("COLUMN_NAME"))

                    ' Empty names are skipped, and a repeated name, for example from another
                    ' owner's table, keeps its first definition.
                    If Len(oColumn) > 0 AndAlso Not oTable.Columns.ContainsKey(oColumn) Then
                        Dim oDbValColumn As New DbValColumn
                        oDbValColumn.Name = oColumn
                        ' For example a DATA_TYPE of 12 yields the filter "SQLType = 12" or
                        ' "ProviderDbType = 12", depending on which column the DataTypes schema
                        ' has.
                        Dim oTypes() As DataRow = oDataTypes.Select(strTypeCode & " = " & CStr(r.Item("DATA_TYPE")))
                        ' With no matching type row the value is DBNull, whose text is empty, so
                        ' both flags come out False.
                        Dim oDataType As Object = If(oTypes.Length > 0, oTypes(0).Item("DataType"), DBNull.Value)
                        oDbValColumn.IsNumeric = IsNumeric(oDataType)
                        oDbValColumn.IsDate = IsDate(oDataType)

                        oTable.Columns.Add(oDbValColumn.Name, oDbValColumn)
                    End If
                Next
            End Using
        Finally
            dbConnection.Close()
        End Try
    End Sub

    Public Function IsNumeric(ByVal dataType As Object) As Boolean
        ' Compares the type's full name text, e.g. "System.Int32" gives True, while
        ' "System.String" or "System.Boolean" gives False.
        Select Case dataType.ToString
            Case GetType(Byte).ToString(),
                 GetType(Decimal).ToString(),
                 GetType(Double).ToString(),
                 GetType(Int16).ToString(),
                 GetType(Int32).ToString(),
                 GetType(Int64).ToString(),
                 GetType(Single).ToString(),
                 GetType(SByte).ToString(),
                 GetType(UInt16).ToString(),
                 GetType(UInt32).ToString(),
                 GetType(UInt64).ToString()
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function IsDate(ByVal dataType As Object) As Boolean
        ' True only for the .NET type name "System.DateTime".
        Return dataType.ToString = GetType(DateTime).ToString()
    End Function

    ''' <summary>
    ''' Only the connection is disposed; the factory instances are shared singletons and are not
    ''' owned here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If dbConnection IsNot Nothing Then
            dbConnection.Dispose()
        End If
    End Sub

    Public Function CreateCommand(ByVal commandText As String) As DbCommand
        Dim newCommand As DbCommand = dbFactory.CreateCommand()
        ' The command shares the connection, which the load methods leave closed, so the caller
        ' must open it through the command's Connection before executing; after the parameterless
        ' constructor dbFactory is Nothing and this call fails.
        newCommand.Connection = Me.dbConnection
        newCommand.CommandText = commandText
        Return newCommand
    End Function

End Class
