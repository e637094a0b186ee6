Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite
Imports Galtarix.IDorvolinDb
Imports Galtarix.RENLETEC.Configuration

''' <summary>
''' A database file under the server path: the system database &lt;ServerPath&gt;\AdminDB\ACSystem.db,
''' a batch's &lt;ServerPath&gt;\Batches\&lt;BatchID&gt;\Batch.db. Its SQL ships in the program folder:
''' Sql\&lt;kind&gt;\Schema\*.sql makes a new database (each file once, in name order) and
''' Sql\&lt;kind&gt;\&lt;name&gt;.sql is the procedure or query a command names, with @parameters.
''' </summary>
Public Class KdoDatabaseClass
    Implements KdoDatabase

    ' The assembly's own folder (CodeBase), also when a test runner runs a shadow copy of it.
    Private Shared ReadOnly sm_strSqlRoot As String = Path.Combine(Path.GetDirectoryName(New Uri(GetType(KdoDatabaseClass).Assembly.CodeBase).LocalPath), "Sql")

    Private m_oConnection As SqliteConnection
    ''' <summary>
    ''' Holds the open transaction, or Nothing. NewCommand attaches it to every command, so all SQL
    ''' run between BeginTransaction and Commit or Rollback joins it.
    ''' </summary>
    Private m_oTransaction As SqliteTransaction
    ''' <summary>
    ''' Logical semaphores live in a Semaphores folder beside this file.
    ''' </summary>
    Private m_strFile As String
    Private m_strSqlFolder As String

    Public WriteOnly Property ActivatePassword As String Implements IKdoDatabase.ActivatePassword
        Set(value As String)
        End Set
    End Property

    Public Sub Open() Implements IKdoDatabase.Open
        ' The system database is always opened with bCreate, so its folder is made if missing and
        ' any schema files it has not had yet are run.
        OpenFile(Path.Combine(AscentInfo.ServerPath, "AdminDB", "ACSystem.db"), "Admin", True)
    End Sub

    Private Shared Function BatchFile(lBatchID As Integer) As String
        ' Invariant culture keeps the folder a plain number; batch 1234 gives
        ' <ServerPath>\Batches\1234\Batch.db.
        Return Path.Combine(AscentInfo.ServerPath, "Batches", lBatchID.ToString(CultureInfo.InvariantCulture), "Batch.db")
    End Function

    ''' <summary>Opens a database file; a new one (bCreate) is made and given its schema, an older one must exist.</summary>
    Private Sub OpenFile(strFile As String, strKind As String, bCreate As Boolean)
        If bCreate Then
            ' A new database needs only its folder, because SQLite makes the file itself when the
            ' connection opens.
            Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        ElseIf Not File.Exists(strFile) Then
            ' Opening an older database never creates one: a missing file is error 1001.
            Throw KdoError(ErrNoDatabase, "There is no database " & strFile)
        End If
        Dim oConnection As New SqliteConnection("Data Source=" & strFile & ";Default Timeout=30")
        Try
            oConnection.Open()
        Catch ex As SqliteException
            Throw KdoError(ex)
        End Try
        ' The fields change only after the open succeeds, so a failed open leaves them as they
        ' were.
        m_oConnection = oConnection
        m_strFile = strFile
        m_strSqlFolder = Path.Combine(sm_strSqlRoot, strKind)
        ' Only a created database gets schema files; an older one is used as it is found.
        If bCreate Then ApplySchema()
    End Sub

    ''' <summary>Runs the schema files the database has not had yet, in one transaction.</summary>
    Private Sub ApplySchema()
        Dim strFolder As String = Path.Combine(m_strSqlFolder, "Schema")
        ' Without a Schema folder, the database is left as SQLite made it.
        If Not Directory.Exists(strFolder) Then Return
        Dim astrFiles() As String = Directory.GetFiles(strFolder, "*.sql")
        ' Ordinal order compares character codes, so 002_a.sql runs before 010_b.sql, but 10.sql
        ' runs before 9.sql.
        Array.Sort(astrFiles, StringComparer.Ordinal)
        ' When no file is new, no transaction is begun at all.
        If Not astrFiles.Any(AddressOf IsNewSchemaFile) Then Return
        BeginTransaction()
        Try
            ' The record table is made inside the same transaction, so a failure removes it
            ' together with every file's changes.
            ExecuteSql("CREATE TABLE IF NOT EXISTS KdoSchemaFile (Name TEXT PRIMARY KEY)", Nothing)
            For Each strFile As String In astrFiles.Where(AddressOf IsNewSchemaFile)
                ExecuteSql(File.ReadAllText(strFile), Nothing)
                ' The bare file name is recorded rather than the path, so the file is skipped on
                ' later opens even if the program folder moves.
                ExecuteSql("INSERT INTO KdoSchemaFile (Name) VALUES (@Name)", {New KdoParameter("Name", Path.GetFileName(strFile))})
            Next
            CommitTransaction()
        Catch
            ' Any failure undoes every file of this run and passes the error on to OpenFile's
            ' caller, so the next open tries them all again.
            RollbackTransaction()
            Throw
        End Try
    End Sub

    Private Function IsNewSchemaFile(strFile As String) As Boolean
        ' Until the record table exists, every file counts as new and KdoSchemaFile is not
        ' queried.
        If QueryTable("SELECT 1 FROM sqlite_master WHERE name = 'KdoSchemaFile'", Nothing).Rows.Count = 0 Then Return True
        Return QueryTable("SELECT 1 FROM KdoSchemaFile WHERE Name = @Name", {New KdoParameter("Name", Path.GetFileName(strFile))}).Rows.Count = 0
    End Function

    ''' <summary>The SQL of a command: the shipped file of that name, or the text itself when it is no name.</summary>
    Friend Function ResolveSql(strText As String) As String
        ' Text that is a single word of letters, digits, underscores or # is always taken as a
        ' name: LoadBatch on the system database reads Sql\Admin\LoadBatch.sql. Text such as
        ' SELECT * FROM Batch runs as SQL.
        If Not Regex.IsMatch(strText, "^[#\w]+$") Then Return strText
        Dim strFile As String = Path.Combine(m_strSqlFolder, strText & ".sql")
        ' A name without its file is error 1003 rather than being run as SQL.
        If Not File.Exists(strFile) Then Throw KdoError(ErrNoProcedure, "There is no procedure or query " & strText)
        Return File.ReadAllText(strFile)
    End Function

    Friend Function NewCommand(strText As String, oParameters As IEnumerable(Of KdoParameter)) As SqliteCommand
        ' Every command passes through here, so any SQL on a closed database is error 1002.
        If m_oConnection Is Nothing Then Throw KdoError(ErrNotOpen, "The database is not open")
        Dim oCommand As SqliteCommand = m_oConnection.CreateCommand()
        oCommand.CommandText = ResolveSql(strText)
        oCommand.Transaction = m_oTransaction
        If oParameters IsNot Nothing Then
            For Each oParameter As KdoParameter In oParameters
                ' The @ is added here, so parameters are named without it. Values pass through
                ' ToDb, so True becomes 1 and Nothing becomes NULL.
                oCommand.Parameters.Add(New SqliteParameter("@" & oParameter.Name, ToDb(oParameter.Value)))
            Next
        End If
        Return oCommand
    End Function

    ''' <summary>Runs SQL; returns the number of rows it changed.</summary>
    Friend Function ExecuteSql(strText As String, oParameters As IEnumerable(Of KdoParameter)) As Integer
        Using oCommand As SqliteCommand = NewCommand(strText, oParameters)
            Try
                ' Returns the number of rows the statement changed; the command is disposed
                ' afterwards, whether or not an error occurred.
                Return oCommand.ExecuteNonQuery()
            Catch ex As SqliteException
                Throw KdoError(ex)
            End Try
        End Using
    End Function

    Friend Function QueryTable(strText As String, oParameters As IEnumerable(Of KdoParameter)) As System.Data.DataTable
        Using oCommand As SqliteCommand = NewCommand(strText, oParameters)
            Try
                ' DataTable.Load reads every row before the reader and command are disposed, so
                ' the returned table stays usable. Values keep SQLite's types, not FromDb's.
                Using oReader As SqliteDataReader = oCommand.ExecuteReader()
                    Dim oTable As New System.Data.DataTable()
                    oTable.Load(oReader)
                    Return oTable
                End Using
            Catch ex As SqliteException
                Throw KdoError(ex)
            End Try
        End Using
    End Function

    ''' <summary>The primary-key columns of a table, in key order.</summary>
    Friend Function KeyColumns(strTable As String) As List(Of String)
        ' table_info's pk is 0 for non-key columns and the 1-based key position otherwise. PRIMARY
        ' KEY (BatchID, DocumentID) gives BatchID, then DocumentID; a table without a declared key
        ' gives an empty list.
        Return QueryTable("PRAGMA table_info(" & Quote(strTable) & ")", Nothing).Rows.Cast(Of System.Data.DataRow)().
            Where(Function(r) CLng(r("pk")) > 0).OrderBy(Function(r) CLng(r("pk"))).Select(Function(r) CStr(r("name"))).ToList()
    End Function

    Public Sub Close() Implements IKdoDatabase.Close
        ' An open transaction is rolled back first, so uncommitted changes are lost on close.
        If m_oTransaction IsNot Nothing Then RollbackTransaction()
        If m_oConnection IsNot Nothing Then m_oConnection.Dispose()
        m_oConnection = Nothing
    End Sub

    Public ReadOnly Property IsOpen As Boolean Implements IKdoDatabase.IsOpen
        Get
            Return m_oConnection IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsInTransaction As Boolean Implements IKdoDatabase.IsInTransaction
        Get
            Return m_oTransaction IsNot Nothing
        End Get
    End Property

    Public Sub BeginTransaction() Implements IKdoDatabase.BeginTransaction
        If m_oConnection Is Nothing Then Throw KdoError(ErrNotOpen, "The database is not open")
        Try
            m_oTransaction = m_oConnection.BeginTransaction()
        Catch ex As SqliteException
            Throw KdoError(ex)
        End Try
    End Sub

    Public Sub CommitTransaction() Implements IKdoDatabase.CommitTransaction
        Try
            ' Call this only inside a transaction. With none, the field is Nothing and Commit
            ' fails before any SQLite error conversion applies.
            m_oTransaction.Commit()
        Catch ex As SqliteException
            Throw KdoError(ex)
        Finally
            m_oTransaction = Nothing
        End Try
    End Sub

    Public Sub RollbackTransaction() Implements IKdoDatabase.RollbackTransaction
        Try
            m_oTransaction.Rollback()
        Finally
            m_oTransaction = Nothing
        End Try
    End Sub

    Public Function GetNewCommand(strCommand As String, Optional eType As CommandType = CommandType.KDO_COMMAND_DEFAULT) As KdoCommand Implements IKdoDatabase.GetNewCommand
        Dim oCommand As New KdoCommandClass()
        ' The command points back to this object, which its Execute and OpenRecordset cast to. No
        ' SQL is resolved until one of them runs.
        oCommand.Database = Me
        oCommand.Command = strCommand
        oCommand.CommandType = eType
        Return oCommand
    End Function

    Public Function OpenRecordset(strSql As String) As KdoRecordset Implements IKdoDatabase.OpenRecordset
        Return New KdoRecordsetClass(Me, strSql, Nothing, Nothing)
    End Function

    Public Function OpenCommandRecordset(oCommand As KdoCommand) As KdoRecordset Implements IKdoDatabase.OpenCommandRecordset
        Return oCommand.OpenRecordset()
    End Function

    Public Function OpenTable(strTable As String) As KdoRecordset Implements IKdoDatabase.OpenTable
        ' The table name also goes to the recordset, so its rows can be written back with Update.
        Return New KdoRecordsetClass(Me, "SELECT * FROM " & Quote(strTable), Nothing, strTable)
    End Function

    ''' <summary>An empty recordset of the table, for AddNew.</summary>
    Public Function OpenTableForInsert(strTable As String) As KdoRecordset Implements IKdoDatabase.OpenTableForInsert
        ' WHERE 0 is false for every row, so no rows are read but the columns are still known.
        Return New KdoRecordsetClass(Me, "SELECT * FROM " & Quote(strTable) & " WHERE 0", Nothing, strTable)
    End Function

    Public Function Execute(strSql As String, Optional bWantReturn As Boolean = False) As Integer Implements IKdoDatabase.Execute
        Return ExecuteSql(strSql, Nothing)
    End Function

    ''' <summary>A value written as an SQL literal.</summary>
    Public Function FormatValue(strTable As String, strColumn As String, oValue As Object) As String Implements IKdoDatabase.FormatValue
        ' The table and column play no part. The value goes through ToDb first, so True gives 1
        ' and Nothing gives NULL.
        Dim o As Object = ToDb(oValue)
        If TypeOf o Is DBNull Then Return "NULL"
        ' Single quotes are doubled, so O'Brien becomes 'O''Brien'.
        If TypeOf o Is String Then Return "'" & CStr(o).Replace("'", "''") & "'"
        If TypeOf o Is Date Then Return "'" & CDate(o).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        Return Convert.ToString(o, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A physical semaphore locks the file its name gives; a logical one a file named after it in the database's Semaphores folder.</summary>
    Public Function GetSemaphore(eType As SemaphoreType, strName As String) As IKdoSemaphore Implements IKdoDatabase.GetSemaphore
        ' A physical semaphore needs no open database; its name is used as the file path.
        If eType = SemaphoreType.SemaphoreTypePhysical Then Return New KdoSemaphoreClass(strName)
        If m_oConnection Is Nothing Then Throw KdoError(ErrNotOpen, "The database is not open")
        ' Characters other than letters, digits, underscore, dot and hyphen become _, so Batch
        ' 42/Lock uses Semaphores\Batch_42_Lock.lck beside the database. Names that differ only in
        ' such characters share one file.
        Return New KdoSemaphoreClass(Path.Combine(Path.GetDirectoryName(m_strFile), "Semaphores", Regex.Replace(strName, "[^\w.-]", "_") & ".lck"))
    End Function

    ''' <summary>The schema version in the DatabaseVars row.</summary>
    Public Function ReadSchemaVersion() As DorvolinSchemaVersion Implements IKdoDatabase.ReadSchemaVersion
        Dim oRows As System.Data.DataTable = QueryTable("SELECT DatabaseVersion FROM DatabaseVars WHERE DatabaseID = 1", Nothing)
        ' When DatabaseVars has no row with ID 1, the version reads as 0.
        Return New DorvolinSchemaVersion(CType(If(oRows.Rows.Count = 0, 0, CInt(oRows.Rows(0)(0))), DorvolinDatabaseVersion))
    End Function

    ''' <summary>Makes the batch's database with the batch schema and its Batch row, and opens it.</summary>
    Public Sub CreateBatch(oSystemDatabase As KdoDatabase, lPubBatchDefID As Integer, lBatchID As Integer, strBatchName As String) Implements IKdoDatabase.CreateBatch
        ' Always creates the file and applies its schema; oSystemDatabase plays no part.
        OpenFile(BatchFile(lBatchID), "Batch", True)
        ' INSERT OR REPLACE replaces a row that clashes on a unique key instead of failing, so a
        ' repeated call for the same batch still succeeds.
        ExecuteSql("INSERT OR REPLACE INTO Batch (BatchID, BatchDefID, Name) VALUES (@BatchID, @BatchDefID, @Name)",
                   {New KdoParameter("BatchID", lBatchID), New KdoParameter("BatchDefID", lPubBatchDefID), New KdoParameter("Name", strBatchName)})
    End Sub

    Public Sub DeleteBatch(lBatchID As Integer) Implements IKdoDatabase.DeleteBatch
        Dim strFolder As String = Path.GetDirectoryName(BatchFile(lBatchID))
        ' Removes the whole batch folder, including any semaphore files in it; a missing folder is
        ' not an error.
        If Directory.Exists(strFolder) Then Directory.Delete(strFolder, True)
    End Sub

    ''' <summary>
    ''' The batch's page-licence signature comes from the licence engine, which holds no licence
    ''' here: nothing is signed and the answer is False.
    ''' </summary>
    Public Function SetPUtil(lPUtil As Integer) As Boolean Implements IKdoDatabase.SetPUtil
        Return False
    End Function

    ''' <summary>The system database of an older installation: &lt;folder&gt;\AdminDB\ACSystem.db.</summary>
    Public Sub OpenOldAdmin(strFolder As String, eVersion As ACVersionsEnum) Implements IKdoDatabase.OpenOldAdmin
        OpenFile(Path.Combine(strFolder, "AdminDB", "ACSystem.db"), "Admin", False)
    End Sub

    Public Sub OpenOldBatch(oSystemDatabase As KdoDatabase, lBatchID As Integer) Implements IKdoDatabase.OpenOldBatch
        OpenFile(BatchFile(lBatchID), "Batch", False)
    End Sub

    Public Sub OpenOldBatchMdb(strFile As String, eVersion As ACVersionsEnum) Implements IKdoDatabase.OpenOldBatchMdb
        OpenFile(strFile, "Batch", False)
    End Sub

    ''' <summary>The batch catalog of a 7.x installation: &lt;folder&gt;\BatchCat.db.</summary>
    Public Sub OpenOldBatchCat(strFolder As String) Implements IKdoDatabase.OpenOldBatchCat
        OpenFile(Path.Combine(strFolder, "BatchCat.db"), "BatchCat", False)
    End Sub
End Class
