' Drives an upgrade of the server's administrative data from an older installation. Main reads the
' command line first: the KTMUpgrade switch runs only the filter-flag procedure and writes a
' status file. Any other run takes the admin semaphore, opens the conversion log and the old
' database, logs in, then DoConversion runs its steps in a fixed order. AddMessage writes every
' message to both the log file and the form, and module fields carry the warning count, error
' count and cancel flag shared with the BatchesConvert event handlers. InitACPaths must run first
' because almost every path is built from m_strServerPath.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports Galtarix.IKdoLib
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions
Imports Galtarix.ConvertEngine
Imports Galtarix.DBCopy
Imports Galtarix.PFCapture
Imports RENLETECError = Galtarix.RENLETEC.Error
Imports Galtarix.RENLETEC.Interop
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.DorvolinDb
Imports Galtarix.IDorvolinDb
Imports Galtarix.DatabaseMaintenance
Imports Galtarix.BatchFilter
Imports System.Windows.Forms
Module Application

#Region "Constants"

    ''' <summary>
    ''' Upper bound on characters kept in the log text box; AddMessage keeps only this many trailing
    ''' characters.
    ''' </summary>
    Private Const MAX_MSG_LENGTH As Integer = 32767
    Private Const MAX_PATH As Short = 260

    Private Const KDOLIB_ACTIVATE_PASSWORD As String = "<KDOLIB_ACTIVATE_PASSWORD>"
    Private Const BATCHCAT_DB As String = "BatchDB\Catalog\BatchCat.mdb"
    Private Const CONVERSION_LOG As String = "Logs\Convert.log"
    ''' <summary>
    ''' Appended to m_strServerPath to locate the file the semaphore object seizes.
    ''' </summary>
    Private Const ADMIN_SEMAPHOR_FILE As String = "\AdminDB\AdminLK.sem"
    ''' <summary>
    ''' Holds the station ID of the last instance that seized the semaphore, so a blocked instance
    ''' can report who holds it.
    ''' </summary>
    Private Const ADMIN_LOCK_ID_FILE As String = "\AdminDB\AdminLID.sem"
    Private Const MAX_OWNERNAME_LENGTH As Integer = 64 'See Semaphor file documentation.

#End Region

#Region "Declarations"

    ''' <summary>
    ''' Created when the module initialises, so AddMessage can write to its text box even in silent
    ''' mode, where the form is never shown.
    ''' </summary>
    Private m_logForm As New frmLog
    ''' <summary>
    ''' WithEvents lets the Status and Warning handlers below receive events while a conversion
    ''' object is assigned here.
    ''' </summary>
    Private WithEvents m_oBatchesConvert As BatchesConvert
    Private m_strAscentLocalPath As String
    Private m_strExePath As String
    Private m_strServerPath As String
    Private m_strStationID As String 'Name of this machine.
    ''' <summary>
    ''' Incremented once per Warning event; reported by DisplayResults but never changes the overall
    ''' status.
    ''' </summary>
    Private m_lWarnings As Integer
    ''' <summary>
    ''' Counts failures caught in DoConversion; any non-zero value makes the overall status failed.
    ''' </summary>
    Private m_lErrors As Integer
    ''' <summary>
    ''' Set by Cancel, passed back to BatchesConvert through each event's ByRef bCancel, and checked
    ''' by DisplayResults.
    ''' </summary>
    Private m_bCancel As Boolean
    ''' <summary>
    ''' VB file number from FreeFile, opened in OpenLogFile and closed at the end of DoConversion.
    ''' </summary>
    Private m_hLogFile As Integer 'File handle for the conversion log.
    Private m_oProfiles As ProfileCapture
    Private m_oSemaphoreFile As clsSemaphoreFile
    ''' <summary>
    ''' Status file path from the logfile switch; empty means WriteStatusToFile does nothing.
    ''' </summary>
    Private m_strLogFile As String 'Log file from commandline
    Private Const ACIS_CONVERSION As String = "ACISConversion"

#End Region

    Public Sub Main()
        Try
            InitACPaths()
            ' A quoted value keeps everything between the quotes, so /logfile:"C:\a b.txt" yields
            ' C:\a b.txt. An unquoted value stops at the first non-word character, so
            ' -logfile=C:\x.txt yields only C.
            Dim match As Match = Regex.Match(Command(), "[-/]logfile[:=](""(?<param>.*?)""|(?<param>\w*))", RegexOptions.IgnoreCase)
            If match.Success Then
                m_strLogFile = match.Groups("param").Value
            End If
            ' The KTMUpgrade path returns here, before the semaphore, log file and login; the
            ' outer Finally still calls Dispose.
            If ExecuteCommandLine() Then
                Return
            End If

            ' The semaphore must be held before the log file is touched, so two stations never
            ' convert at once.
            CreateSemaphoreFile()
            OpenLogFile()

            Dim oOldVersionInfo As OldVersionInfo = New OldVersionInfo(m_strServerPath, KDOLIB_ACTIVATE_PASSWORD)
            Dim oOldDatabase As KdoDatabase = Nothing
            Try
                oOldDatabase = oOldVersionInfo.OpenDatabase()
                Login()

                ' In unattended mode the form is shown without a cancel button and is never run
                ' modally, so the process exits once DoConversion finishes.
                If Not Silent Then
                    m_logForm.btnCancel.Visible = Not UnattendedMode
                    m_logForm.Show()
                End If
                DoConversion(oOldVersionInfo, oOldDatabase)

                If Not Silent And Not UnattendedMode Then
                    ' Blocks on the form's message loop until the user closes it, which keeps the
                    ' results visible.
                    System.Windows.Forms.Application.Run(m_logForm)
                End If

            Finally
                ' Closes the old database and drops its COM reference even when login or
                ' conversion throws.
                If oOldDatabase IsNot Nothing Then
                    If oOldDatabase.IsOpen Then
                        oOldDatabase.Close()
                    End If
                    If System.Runtime.InteropServices.Marshal.IsComObject(oOldDatabase) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(oOldDatabase)
                End If
            End Try
        Catch e As TimeoutException
            ' Treated as a failure to seize the semaphore; the lock ID file names the station that
            ' last seized it.
            Dim ownerName As String = GetLastFileOwner()

            If (Len(ownerName) > 0) Then
                MsgBox(RENLETECError.DorvolinResourceManager.ReplaceProductTokens(My.Resources.strCantCreateSemaphore) + " " + ownerName, MsgBoxStyle.Critical, RENLETECError.DorvolinResourceManager.ReplaceProductTokens(My.Resources.strApplicationName))
            Else
                MsgBox(RENLETECError.DorvolinResourceManager.ReplaceProductTokens(RENLETECError.DorvolinResourceManager.ReplaceProductTokens(My.Resources.strCantCreateSemaphoreUnknownId)), MsgBoxStyle.Critical, RENLETECError.DorvolinResourceManager.ReplaceProductTokens(My.Resources.strApplicationName))
            End If
        Catch ex As OperationCanceledException ' Don't display - User got his warning that the program was closing down.
        Catch ex As Exception
            ' Any other failure is shown here, such as the registry error from InitACPaths or the
            ' rights error from Login. OperationCanceledException, from a declined overwrite or
            ' failed user validation, is swallowed silently by the catch above.
            MsgBox(ex.Message, MsgBoxStyle.Critical, RENLETECError.DorvolinResourceManager.ReplaceProductTokens(My.Resources.strApplicationName))
        Finally
            ' Runs on every exit path so the semaphore and profile objects are released.
            Dispose()
        End Try
    End Sub

    Private ReadOnly Property Silent() As Boolean
        Get
            ' Any slash or dash followed by s or S anywhere in the command line turns this on.
            Return Regex.IsMatch(Command(), "[/-]s", RegexOptions.IgnoreCase)
        End Get
    End Property

    Private ReadOnly Property UnattendedMode() As Boolean
        Get
            ' Same rule as Silent, but keyed on a or A.
            Return Regex.IsMatch(Command(), "[/-]a", RegexOptions.IgnoreCase)
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the KTMUpgrade switch is present, telling Main the run is finished.
    ''' It does so whether the upgrade succeeded or not.
    ''' </summary>
    Private Function ExecuteCommandLine() As Boolean
        If Regex.IsMatch(Command(), "[-/]KTMUpgrade", RegexOptions.IgnoreCase) Then
            Try
                Dim oSystemDatabase As KdoDatabase = New KdoDatabaseClass()
                Using disposer As New ComDisposer(oSystemDatabase)
                    With oSystemDatabase
                        .ActivatePassword = KDOLIB_ACTIVATE_PASSWORD
                        .Open()
                        UpgradeFilterFlagsForKTMBatches(oSystemDatabase)
                        .Close()
                    End With
                End Using


                ' The logStatus switch gates only the success record; failures are recorded
                ' whenever a logfile path was given.
                If Regex.IsMatch(Command(), "[-/]logStatus", RegexOptions.IgnoreCase) Then
                    WriteStatusToFile(0, "SUCCESS")
                End If
            Catch e As DorvolinDbException
                ' Failures writing the status file are ignored, so nothing escapes to Main's
                ' message boxes in this mode.
                Try
                    WriteStatusToFile(e.ErrorCode, e.Message)
                Catch
                    ' ignore
                End Try
            Catch e As Exception
                Try
                    WriteStatusToFile(-1, e.Message)
                Catch
                    ' ignore
                End Try
            End Try

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Steps run in order: schema update, optional batch backup and conversion, catalog export,
    ''' batch class export, filter conversion, then filter flags. The first exception skips all
    ''' later steps and is logged as one error. The summary is always written before the log file is
    ''' closed.
    ''' </summary>
    Private Sub DoConversion(oOldVersionInfo As OldVersionInfo, oOldDatabase As KdoDatabase)
        Dim strMsg As String
        Dim strSrcPath As String = oOldVersionInfo.Folder

        strMsg = String.Format("{0}:{1}", Now, My.Resources.strStarted)
        AddMessage(strMsg)

        Try
            Dim updater As New Updater(oOldDatabase)
            ' Brings the old database schema up from the version it reports before any data is
            ' read through it.
            updater.Update(oOldVersionInfo.SchemaVersion)

            If AreBatchesInAccess() Then
                ' Backs up the existing batch databases and scripts before ConvertBatches alters
                ' the batch data.
                BackupPreviousBatchFiles(strSrcPath)
                ConvertBatches(oOldVersionInfo, oOldDatabase, strSrcPath)
            End If

            ExportBatchCatalogXML()

            XMLExportBatchClasses(oOldDatabase)

            ConvertBatchClassFilter(oOldDatabase)

            UpgradeFilterFlagsForKTMBatches(oOldDatabase)

        Catch ex As Exception
            Dim strError As String = ex.Message
            ' Keeps at most 1024 characters; a 3000-character message keeps its first 1024, and a
            ' 50-character one stays whole.
            strError = strError.Substring(0, Math.Min(1024, strError.Length))
            strMsg = (My.Resources.strError & Err.Number & " - " & strError)
            AddMessage(strMsg)
            m_lErrors += 1
        End Try
        DisplayResults()
        FileClose(m_hLogFile)
        DeleteBatchCatDat()
    End Sub

    ''' <summary>
    ''' Returns True only when the configured DBMS is SQL Server and BatchStorageOption is False;
    ''' ConvertBatches checks this again itself.
    ''' </summary>
    Private Function AreBatchesInAccess() As Boolean
        Dim config As IDorvolinConfig = New DorvolinConfig()
        config.Password = KDOLIB_ACTIVATE_PASSWORD
        Dim isAccess As Boolean = Not config.BatchStorageOption
        Dim isSqlServer As Boolean = config.IsDBMSSqlServer
        Return isSqlServer And isAccess
    End Function

    ''' <summary>
    ''' Cancellation takes precedence over the counts. Otherwise the status is success only with
    ''' zero errors, so 3 warnings and 0 errors still report success.
    ''' </summary>
    Private Sub DisplayResults()
        Dim strMsg As String
        Dim strOverallStatus As String

        'Turn cursor default and All done.
        m_logForm.Cursor = Cursors.Default
        ' The cancel button becomes the close button once the run is over.
        m_logForm.btnCancel.Text = My.Resources.strOK

        strMsg = My.Resources.strSeparator
        AddMessage(strMsg)

        If m_bCancel Then
            strMsg = String.Format("{0}:{1}{2}{3}", Now, My.Resources.strCompleted, My.Resources.strFailed, My.Resources.strCancelled)
            AddMessage(strMsg)
        Else
            If m_lErrors = 0 Then
                strOverallStatus = My.Resources.strSuccess
            Else
                strOverallStatus = My.Resources.strFailed
            End If

            ' Builds one line of date, completed text, status, warning count and error count from
            ' resource fragments concatenated with no separators.
            strMsg = String.Format("{0}:{1}{2}{3}{4}{5}{6}{7}{8}", Now, My.Resources.strCompleted, strOverallStatus, My.Resources.strWith, m_lWarnings, My.Resources.strWarnings, My.Resources.strAnd, m_lErrors, My.Resources.strErrors)
            AddMessage(strMsg)
        End If
    End Sub

    ''' <summary>
    ''' Removes BatchCat.dat from the user's temp folder, if present, after conversion.
    ''' </summary>
    Private Sub DeleteBatchCatDat()
        Dim targetPath As String
        Dim batchCatDatPath As String = Path.GetTempPath()
        targetPath = Path.Combine(batchCatDatPath, "BatchCat.dat")

        If (File.Exists(targetPath)) Then
            File.Delete(targetPath)
        End If
    End Sub

    ''' <summary>
    ''' Runs the procUpgradeFilterFlags stored command; used both by the KTMUpgrade switch and as
    ''' the last conversion step.
    ''' </summary>
    Private Sub UpgradeFilterFlagsForKTMBatches(oSystemDatabase As KdoDatabase)
        Dim cmdUpgradeFilterFlags As KdoCommand = oSystemDatabase.GetNewCommand("procUpgradeFilterFlags")
        Using disposer As New ComDisposer(cmdUpgradeFilterFlags)
            cmdUpgradeFilterFlags.Execute()
        End Using
    End Sub

    Private Sub ConvertBatchClassFilter(oSystemDatabase As KdoDatabase)
        ' Any existing BatchFilter row means the conversion already happened, so the method
        ' returns and a second run adds no duplicate filters.
        Dim rsCheck As KdoRecordset = oSystemDatabase.OpenRecordset("SELECT * FROM BatchFilter")
        Using disposer As New ComDisposer(rsCheck)
            Dim recordsExist = Not rsCheck.EOF
            rsCheck.Close()
            If recordsExist Then
                Return
            End If
        End Using

        Dim strMsg As String = My.Resources.strConvertBatchFilter
        AddMessage(strMsg)

        Dim classFilters As List(Of BatchClassFilterRow) = New List(Of BatchClassFilterRow)()
        Dim rs As KdoRecordset = oSystemDatabase.OpenRecordset("SELECT * FROM BatchClassFilter")
        Using disposer As New ComDisposer(rs)
            If Not rs.EOF Then
                Dim classFilter As BatchClassFilterRow

                While (Not rs.EOF)
                    ' Collects every BatchClassFilter row into memory before any new filters are
                    ' written.
                    classFilter = New BatchClassFilterRow(rs.FieldValueString("UserID"), rs.FieldValueString("BatchClassName"), rs.FieldValueLong("ProcessID"))
                    classFilters.Add(classFilter)
                    rs.MoveNext()
                End While
            End If
        End Using

        If (classFilters.Count > 0) Then
            Dim converter = New BatchFilterUpgrade()
            ' BatchFilterUpgrade turns the per-class rows into BatchFilterRow entries. Each one is
            ' stored through procAddBatchFilter with FilterID fixed to default.
            Dim filters As BatchFilterRow() = converter.GetBatchFilters(classFilters)
            For Each filter As BatchFilterRow In filters
                Dim addBatchFilterSql As KdoCommand = oSystemDatabase.GetNewCommand("procAddBatchFilter")
                Using disposer As New ComDisposer(addBatchFilterSql)
                    addBatchFilterSql.AddParameter("UserID", filter.UserID, 255)
                    addBatchFilterSql.AddParameter("ProcessID", filter.ProcessID, 0)
                    addBatchFilterSql.AddParameter("FilterID", "default", 32)
                    addBatchFilterSql.AddParameter("BatchFilter", filter.FilterXmlString)
                    addBatchFilterSql.Execute()
                End Using
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the old service pack number, then hands paths, versions and the upgrade flag to
    ''' BatchesConvert. Its events feed the log while it runs.
    ''' </summary>
    Private Sub ConvertBatches(oOldVersionInfo As OldVersionInfo, oSystemDatabase As KdoDatabase, strSrcPath As String)
        If AreBatchesInAccess() Then
            Dim bACISUpgrade As Boolean = IsAcisUpgrade()

            Dim mSPNum As Long
            Dim rs As KdoRecordset = oSystemDatabase.OpenRecordset("SELECT * FROM DatabaseVars WHERE DatabaseID=1")
            Try
                ' If DatabaseVars has no row with DatabaseID 1, mSPNum stays 0.
                If Not rs.EOF Then
                    Try
                        mSPNum = rs.FieldValueLong("ServicePackNum")
                    Catch ex As System.Runtime.InteropServices.COMException
                        ' This one COM error code is tolerated and also leaves mSPNum at 0; any
                        ' other COM error propagates to DoConversion.
                        If (ex.ErrorCode <> -2147217450) Then
                            Throw
                        End If
                    End Try
                End If
            Finally
                rs.Close()
                If System.Runtime.InteropServices.Marshal.IsComObject(rs) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rs)
            End Try

            ' Assigning to the WithEvents field wires the Status and Warning handlers. Setting it
            ' back to Nothing after conversion unhooks them.
            m_oBatchesConvert = New BatchesConvert
            m_oBatchesConvert.Init(m_strAscentLocalPath, m_strServerPath, strSrcPath, bACISUpgrade, oOldVersionInfo.Version, mSPNum)
            m_oBatchesConvert.ConvertBatches(oSystemDatabase, oSystemDatabase)
            m_oBatchesConvert = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Only sets the flag; running work stops when BatchesConvert reads bCancel from the next
    ''' event.
    ''' </summary>
    Public Sub Cancel()
        m_bCancel = True
    End Sub

    Private Sub m_oBatchesConvert_Status(ByVal strStatus As String, ByRef bCancel As Boolean) Handles m_oBatchesConvert.Status
        AddMessage(strStatus)
        ' Handing the flag back through ByRef is how a cancel request reaches the running
        ' conversion.
        bCancel = m_bCancel
    End Sub

    Private Sub m_oBatchesConvert_Warning(ByVal strWarning As String, ByRef bCancel As Boolean) Handles m_oBatchesConvert.Warning
        Dim strMsg As String

        strMsg = My.Resources.strWarning & strWarning
        AddMessage(strMsg)
        m_lWarnings = m_lWarnings + 1
        bCancel = m_bCancel
    End Sub

    Private Sub InitACPaths()
        ' A trailing backslash is added, so an empty setting becomes just a backslash, which the
        ' check below rejects.
        m_strExePath = AscentInfo.ExePath & "\"
        m_strServerPath = AscentInfo.ServerPath & "\"
        m_strStationID = AscentInfo.StationID
        m_strAscentLocalPath = AscentInfo.LocalPath

        ' Example: ServerPath empty gives a backslash, and the run stops with the registry error
        ' before anything else happens.
        If m_strServerPath = "\" Or m_strExePath = "\" Or m_strStationID = "" Then
            Throw New InvalidOperationException(My.Resources.strRegistryError)
        End If
    End Sub

    Private Sub OpenLogFile()
        ' An existing log is deleted without asking when the command line contains the literal /a
        ' or /s. Otherwise the user is asked with No as the default, and declining aborts the run
        ' through OperationCanceledException.
        If System.IO.File.Exists(m_strServerPath & CONVERSION_LOG) = True Then
            If InStr(Command(), "/a") > 0 Or InStr(Command(), "/s") > 0 Then
                System.IO.File.Delete(m_strServerPath & CONVERSION_LOG)
            Else
                If MsgBox(My.Resources.strLogFile & m_strServerPath & CONVERSION_LOG & My.Resources.strAlreadyExists & vbCrLf & _
                        My.Resources.strAskOverwrite & vbCrLf & vbCrLf & My.Resources.strOverwriteInstructions, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, RENLETECError.DorvolinResourceManager.ReplaceProductTokens(My.Resources.strApplicationName)) = MsgBoxResult.Yes Then
                    System.IO.File.Delete(m_strServerPath & CONVERSION_LOG)
                Else
                    Throw New OperationCanceledException
                End If
            End If
        End If

        ' The log is opened for append, but any earlier file at this path has just been deleted,
        ' so each run starts a fresh log.
        m_hLogFile = FreeFile()
        FileOpen(m_hLogFile, m_strServerPath & CONVERSION_LOG, OpenMode.Append)
    End Sub


    ''' <summary>
    ''' Needs m_hLogFile open, so it must not be called before OpenLogFile or after DoConversion
    ''' closes the file.
    ''' </summary>
    Private Sub AddMessage(ByRef strMsg As String)
        'Write it to disk.
        PrintLine(m_hLogFile, strMsg)

        'Now display it (if we have used up all of the room (this.maxlength = 32767, the default) in the 
        'text box then concatenating another string message onto the end of the text box, won't work.  Therefore
        'keep only the MAX_MSG_LENGTH tail characters of the text in the text box.
        m_logForm.txtMsg.Text = Right((m_logForm.txtMsg.Text & strMsg & vbCrLf), MAX_MSG_LENGTH)
        ' Puts the caret at the end of the text so ScrollToCaret brings the newest message into
        ' view.
        m_logForm.txtMsg.Select(m_logForm.txtMsg.TextLength - 1, 0)
        m_logForm.txtMsg.ScrollToCaret()
        ' Forces a repaint because the conversion runs on the UI thread before any message loop is
        ' running.
        m_logForm.Update()
    End Sub

    ''' <summary>
    ''' InitProfileCapture always runs, but the /i switch skips user validation and the rights
    ''' check.
    ''' </summary>
    Private Sub Login()
        Dim bRet As Boolean
        Dim strMsg As String

        'Login to the system.
        m_oProfiles = New ProfileCapture
        m_oProfiles.InitProfileCapture()

        If InStr(Command(), "/i") > 0 Then Exit Sub
        ' A failed or abandoned validation aborts the run silently via OperationCanceledException.
        If Not m_oProfiles.ValidateUser(True, "") Then Throw New OperationCanceledException

        'Verify security has access to Document entities.
        bRet = m_oProfiles.HasRight(TableType.kDocumentTable, ProfileRight.kProfileAdmin)
        If Not bRet Then
            strMsg = My.Resources.strNoRights
            Throw New AccessViolationException(strMsg)
        End If
    End Sub

    ''' <summary>
    ''' Seizes the semaphore as this station, then records the station ID only after the seize
    ''' succeeds.
    ''' </summary>
    Private Sub CreateSemaphoreFile()
        m_oSemaphoreFile = New clsSemaphoreFile
        m_oSemaphoreFile.File = m_strServerPath & ADMIN_SEMAPHOR_FILE
        m_oSemaphoreFile.Owner = m_strStationID
        m_oSemaphoreFile.Sieze(10, 1000)
        SetLastFileOwner()
    End Sub

    Private Sub SetLastFileOwner()
        ' Overwrites the lock ID file in UTF-16 so GetLastFileOwner, which uses the same encoding,
        ' can read it back.
        Using writer As StreamWriter = New StreamWriter(m_strServerPath & ADMIN_LOCK_ID_FILE, False, Encoding.Unicode)
            writer.WriteLine(m_strStationID)
        End Using
    End Sub

    Private Function GetLastFileOwner() As String
        Using reader As StreamReader = New StreamReader(m_strServerPath & ADMIN_LOCK_ID_FILE, Encoding.Unicode)
            ' Returns Nothing for an empty file, which Main's Len check treats as an unknown
            ' owner.
            Return reader.ReadLine()
        End Using
    End Function

    Private Sub WriteStatusToFile(nStatus As Integer, strStatusMessage As String)
        If String.IsNullOrEmpty(m_strLogFile) Then
            Return
        End If

        ' Replaces the file with two lines, for example Status = -1 and Message = followed by the
        ' exception text.
        Using writer As StreamWriter = New StreamWriter(m_strLogFile)
            writer.WriteLine(String.Format("Status = {0}", nStatus))
            writer.WriteLine(String.Format("Message = {0}", strStatusMessage))
        End Using
    End Sub

    Private Sub ExportBatchCatalogXML()
        Using exporter As AcisDbXmlConverter = New AcisDbXmlConverter()
            exporter.SimpleExportCatalogToXml()
        End Using
    End Sub

    Private Function IsAcisUpgrade() As Boolean
        ' CStr turns a missing setting into an empty string, so any non-empty value marks an
        ' upgrade. Otherwise the remote-site configuration decides.
        Dim currVersion As String = CStr(AscentInfo.GetRegistrySetting(ACIS_CONVERSION, "", False))
        Dim bAcisUpgrade As Boolean = Not currVersion = ""
        If Not bAcisUpgrade Then
            bAcisUpgrade = RemoteSite()
        End If
        Return bAcisUpgrade
    End Function

    Private Function RemoteSite() As Boolean
        Dim config As clsACConfig = New clsACConfig()
        config.Init("", "")
        Return config.RemoteSite
    End Function

    ''' <summary>
    ''' Releases the semaphore and profile objects, then collects, waits for finalizers and collects
    ''' again. That last pass reclaims objects freed by those finalizers before the process ends.
    ''' </summary>
    Public Sub Dispose()
        If m_oSemaphoreFile IsNot Nothing Then
            m_oSemaphoreFile.Dispose()
        End If
        If m_oProfiles IsNot Nothing Then
            m_oProfiles.Dispose()
        End If

        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Here Src means the old version's folder and Dest means the current server folder. Top-level
    ''' MDB files are moved from the server into the old folder, skipping names already there. If
    ''' the old folder already has A.mdb, only B.mdb moves.
    ''' </summary>
    Private Sub BackupPreviousBatchFiles(ByVal strOldVersionPath As String)
        Dim strSrcBatchMdb As String = System.IO.Path.Combine(strOldVersionPath, "BatchDB")
        Dim strDestBatchMdb As String = System.IO.Path.Combine(m_strServerPath, "BatchDB")
        Dim astrMdbFiles As String() = System.IO.Directory.GetFiles(strDestBatchMdb, "*.MDB", IO.SearchOption.TopDirectoryOnly)

        If astrMdbFiles.Count <> 0 Then
            System.IO.Directory.CreateDirectory(strSrcBatchMdb)

            For Each strMdbFile As String In astrMdbFiles
                Dim fInfo As IO.FileInfo = New System.IO.FileInfo(strMdbFile)
                Dim strSrcFile As String = System.IO.Path.Combine(strSrcBatchMdb, fInfo.Name)

                If Not System.IO.File.Exists(strSrcFile) Then
                    System.IO.File.Move(strMdbFile, strSrcFile)
                End If
            Next
        End If

        BackupPreviousSamplesAndScripts(strOldVersionPath, "PubTypes")
    End Sub

    ''' <summary>
    ''' Copies the Scripts folder and each Samples subfolder, one level deep, from the server into
    ''' the old version folder.
    ''' </summary>
    Private Sub BackupPreviousSamplesAndScripts(ByVal strOldVersionPath As String, ByVal strSubPath As String)
        BackupPreviousSubFolder(strOldVersionPath, strSubPath + "\Scripts")

        Dim sSamplr As String = System.IO.Path.Combine(System.IO.Path.Combine(m_strServerPath, strSubPath), "Samples")

        Dim astrSampleDirs As String() = System.IO.Directory.GetDirectories(sSamplr)
        For Each strSampleDir As String In astrSampleDirs
            ' FileInfo is used here only for Name, which gives the last segment of the directory
            ' path.
            Dim dInfo As IO.FileInfo = New System.IO.FileInfo(strSampleDir)

            BackupPreviousSubFolder(strOldVersionPath, strSubPath + "\Samples\" + dInfo.Name)
        Next
    End Sub

    ''' <summary>
    ''' Creates the backup folder even when there is nothing to copy. It copies top-level files only
    ''' and never overwrites an existing backup.
    ''' </summary>
    Private Sub BackupPreviousSubFolder(ByVal strOldVersionPath As String, ByVal strSubPath As String)

        Dim strSrcFolderPath As String = System.IO.Path.Combine(strOldVersionPath, strSubPath)

        System.IO.Directory.CreateDirectory(strSrcFolderPath)

        Dim strDestFolderPath As String = System.IO.Path.Combine(m_strServerPath, strSubPath)

        Dim astrFiles As String() = System.IO.Directory.GetFiles(strDestFolderPath, "*.*", IO.SearchOption.TopDirectoryOnly)
        For Each strInFile As String In astrFiles


            Dim fInfo As IO.FileInfo = New System.IO.FileInfo(strInFile)

            Dim strOutFile As String = System.IO.Path.Combine(strSrcFolderPath, fInfo.Name)
            If Not System.IO.File.Exists(strOutFile) Then
                System.IO.File.Copy(strInFile, strOutFile)
            End If
        Next
    End Sub


    Private Sub XMLExportBatchClasses(oDatabase As KdoDatabase)

        Dim strDDPath As String

        Dim exporter As DbXmlConverter = New DbXmlConverter()
        exporter.DataDefinitionType = DbXmlConverter.DorvolinAcXmlDataDefType.dorvolinAcGenericXMLDataDefType
        exporter.DatabaseType = DbXmlConverter.DorvolinAcDatabaseType.dorvolinAcAdminDatabase
        ' The reference is relative to each exported XML file, so from PubTypes\X.pub\X.xml it
        ' resolves to PubTypes\Admin.dtd, which is written just below.
        exporter.ExportDataDefinitionFile = "..\Admin.dtd"
        exporter.UseUniversalFormat = True
        strDDPath = System.IO.Path.Combine(System.IO.Path.Combine(m_strServerPath, "PubTypes"), "Admin.dtd")
        exporter.ExportSetupDataDefinition(oDatabase, strDDPath)

        Dim rs As KdoRecordset = Nothing
        Try
            ' Only batch classes that were published and not deleted are exported.
            rs = oDatabase.OpenRecordset("SELECT OriginalBatchDefID, PublishedBatchDefID FROM BatchDefID WHERE LastPublished IS NOT NULL AND Deleted = 0")

            While Not rs.EOF
                Dim lPublishedBatchClassID As Integer = rs.FieldValueLong("PublishedBatchDefID")
                Dim strBatchClassID As String = HexBatchNumber(rs.FieldValueLong("OriginalBatchDefID"))
                ' Folder and file name both come from the original definition ID, while the export
                ' reads the published one. A server path of S:\Srv\ and a name X give
                ' S:\Srv\PubTypes\X.pub\X.xml.
                Dim strOutFile As String = Path.Combine(String.Format("{0}PubTypes\{1}.pub", m_strServerPath, strBatchClassID), String.Format("{0}.xml", strBatchClassID))
                ' Clears the read-only flag so the export can overwrite the file; the file must
                ' already exist, since SetAttributes throws on a missing path.
                File.SetAttributes(strOutFile, FileAttributes.Normal)
                Dim strMsg As String = String.Format(My.Resources.strExportPubTypeXml, strOutFile)
                AddMessage(strMsg)
                exporter.ExportSetupToXml(oDatabase, strOutFile, lPublishedBatchClassID, 0)

                rs.MoveNext()
            End While
        Finally
            If Not rs Is Nothing Then
                rs.Close()
                If System.Runtime.InteropServices.Marshal.IsComObject(rs) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(rs)
            End If
        End Try
    End Sub
End Module
