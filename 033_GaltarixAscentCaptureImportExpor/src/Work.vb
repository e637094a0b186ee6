' Moves batch class definitions, user profiles and KCNS site profiles between the injected admin
' database and an AdminDB folder of XML files, or from an older admin database file into the admin
' database. A caller constructs the object, calls SetDatabase, sets the directories and the
' ImportExport flags, fills the batch class name list (Add or PopFromSrc), and then calls
' Transfer; UnPack and Pack extract or compress that AdminDB folder, and UnPack also picks the
' transfer direction. OpenTheDatabases points dbSrc and dbDest at the injected database or at a
' file it opens, according to m_nTransferType, and CloseTheDatabases drops them again. Every
' Do*Transfer step configures a shared converter (m_oDbCopy or m_oAcisXml), and their Status and
' Warning events reach callers through the Message event. XmlExportBatchClass is a separate path
' that writes one batch to one XML file.
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Galtarix.AscentCapture.AdminDataSubstitution
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.IDorvolinDb
Imports Galtarix.IKdoLib
Imports Galtarix.DBCopy
Imports Galtarix.RENLETEC.Error
Imports Galtarix.CabLib
Imports Galtarix.CaptureDataObjects
Imports Galtarix.DorvolinFileSys


Public Class Work
    Implements IDisposable

    ''' <summary>
    ''' Passed unchanged to the converters' TransferMode; what each value does on a name clash is
    ''' decided by those converters.
    ''' </summary>
    Enum TransferModes
        CreateNewIfNotExist
        DuplicateIfExist
        UpdateIfExist
    End Enum
    ''' <summary>
    ''' Set by TransferType, UnPack, XmlExportBatchClass and by Transfer itself; it decides which
    ''' databases OpenTheDatabases opens and which branch Transfer and PopFromSrc take.
    ''' </summary>
    Enum TransferDirection As Integer
        ImportFromDB = 0
        ImportFromXml = 1
        ExportToXml = 2
    End Enum

    Private m_nTransferType As TransferDirection
    ''' <summary>
    ''' Every status line, from this class or from either converter, is raised here through
    ''' SendMessage.
    ''' </summary>
    Public Event Message(ByRef Msg As String)

    ''' <summary>
    ''' Names of the batch classes that the next transfer marks; List.Add does no duplicate check,
    ''' so PopFromSrc called twice lists each name twice.
    ''' </summary>
    Private batchClassNames As New List(Of String)
    Dim CurTransferMode As TransferModes
    Private sSourceDirectory As String
    Private m_strSourceFile As String
    Private m_strDestFile As String
    Private sDestinationDirectory As String
    Dim bCopySamplePages As Boolean
    Private Const m_strExportSetupDTD As String = "Admin.dtd"
    Private Const m_strMappingFile As String = "AcMap.xml"
    ''' <summary>
    ''' These paths begin with a backslash and are joined to a directory by plain concatenation,
    ''' e.g. source "D:\Exp" gives "D:\Exp\AdminDB\admin.xml".
    ''' </summary>
    Private Const m_strXmlFile As String = "\AdminDB\admin.xml"
    Private Const cm_strXmlFileBatchDefRights As String = "\AdminDB\BatchDefRights.xml"
    Private Const m_strKCNSProfilesXmlFile As String = "\AdminDB\KCNSSiteProfiles.xml"
    Private Const m_strUserProfilesXmlFile As String = "\AdminDB\UserProfiles.xml"
    Private m_bDoBatchClassWork As Boolean
    Private m_bDoBatchClassAssignmentWork As Boolean
    ''' <summary>
    ''' WithEvents lets the shared Status and Warning handlers further down receive this converter's
    ''' events.
    ''' </summary>
    Private WithEvents m_oAcisXml As AcisDbXmlConverter
    Dim CurKCNSTransferMode As TransferModes
    Private m_bDoKcnsProfilesWork As Boolean
    Private m_bDoUserProfilesWork As Boolean

    Private Const ADMIN_DB As String = "AdminDB"
    Private Const OCR_PATH As String = "OcrDict"

    ''' <summary>
    ''' Created lazily by Transfer, PopFromSrc or XmlExportBatchClass and reused afterwards, so
    ''' settings from one run carry into the next unless they are overwritten.
    ''' </summary>
    Private WithEvents m_oDbCopy As DbXmlConverter
    Private m_strExePath As String
    Private m_strServerPath As String
    ''' <summary>
    ''' dbSrc and dbDest only hold a value between OpenTheDatabases and CloseTheDatabases; both can
    ''' point at the same injected database object.
    ''' </summary>
    Private dbSrc As IKdoLib.KdoDatabase
    Private dbDest As IKdoLib.KdoDatabase
    ''' <summary>
    ''' True only while dbSrc is a file this class opened itself, so CloseTheDatabases closes that
    ''' one and never the injected admin database.
    ''' </summary>
    Private m_bOpenedMdbSrc As Boolean
    Private m_oKdoDbAdmin As IKdoLib.KdoDatabase
    Private Const mc_strKdoDbPassword As String = "<KDO_DB_PASSWORD>"
    ''' <summary>
    ''' Rebuilt empty at the start of each Transfer and handed to m_oDbCopy as OldNameMap;
    ''' GetNewBatchDefIDFromOldName and OldNameCollection read it afterwards.
    ''' </summary>
    Private m_oOldNameCollection As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Applied to every batch class the XML import wrote, after that import has committed.
    ''' </summary>
    Private m_oSubstitutions As New PathSubstitutions()

    Property ServerPath() As String
        Get
            ServerPath = m_strServerPath
        End Get
        Set(ByVal Value As String)
            ' Stored as a full path so that ArePathsEqual in Transfer compares absolute forms; a
            ' relative value resolves against the current directory.
            m_strServerPath = (New IO.DirectoryInfo(Value)).FullName
        End Set
    End Property

    ''' <summary>
    ''' Reaches only the batch class converter; it has no effect before one exists or on the profile
    ''' converter.
    ''' </summary>
    Public WriteOnly Property DoCancel() As Boolean
        Set(ByVal bCancel As Boolean)
            If Not m_oDbCopy Is Nothing Then
                m_oDbCopy.Cancel = bCancel
            End If
        End Set
    End Property

    Public Property CopySamplePages() As Boolean
        Get
            CopySamplePages = bCopySamplePages
        End Get
        Set(ByVal bCopyPages As Boolean)
            bCopySamplePages = bCopyPages
        End Set
    End Property

    Property DestinationDirectory() As String
        Get
            DestinationDirectory = sDestinationDirectory
        End Get
        Set(ByVal newDir As String)
            Dim oInfo As New IO.DirectoryInfo(newDir)
            sDestinationDirectory = oInfo.FullName
            LogMsg("DestinationDirectory:" & sDestinationDirectory, TraceEventType.Verbose)
        End Set
    End Property

    Property SourceDirectory() As String
        Get
            SourceDirectory = sSourceDirectory
        End Get
        Set(ByVal newDir As String)
            ' FullName only makes the path absolute; whether the directory exists is checked later
            ' by CheckSourceDirectory.
            Dim oInfo As New IO.FileInfo(newDir)


            sSourceDirectory = oInfo.FullName
            LogMsg("SourceDirectory:" & sSourceDirectory, TraceEventType.Verbose)
        End Set
    End Property

    Public Property SourceFile() As String
        Get
            Return m_strSourceFile
        End Get
        Set(ByVal Value As String)
            m_strSourceFile = Value
        End Set
    End Property

    Public Property DestFile() As String
        Get
            Return m_strDestFile
        End Get
        Set(ByVal Value As String)
            m_strDestFile = Value
        End Set
    End Property

    Public Property KCNSTransferMode() As TransferModes
        Get
            KCNSTransferMode = CurKCNSTransferMode
        End Get
        Set(ByVal Value As TransferModes)
            CurKCNSTransferMode = Value
        End Set
    End Property

    Public Property TransferMode() As TransferModes
        Get
            TransferMode = CurTransferMode
        End Get
        Set(ByVal Mode As TransferModes)
            CurTransferMode = Mode
        End Set
    End Property

    Public WriteOnly Property TransferType() As TransferDirection
        Set(ByVal nType As TransferDirection)
            m_nTransferType = nType
        End Set
    End Property

    ''' <summary>
    ''' Plain concatenation: destination "C:\Srv" yields "C:\Srv\AdminDB\SetupData".
    ''' </summary>
    Public ReadOnly Property DestSetupDataDirectory() As String
        Get
            DestSetupDataDirectory = sDestinationDirectory & "\AdminDB\SetupData"
        End Get
    End Property

    Public ReadOnly Property SrcSetupDataDirectory() As String
        Get
            SrcSetupDataDirectory = sSourceDirectory & "\AdminDB\SetupData"
        End Get
    End Property

    ''' <summary>
    ''' Appends batch class names found in the source to the list without clearing it first: from
    ''' admin.xml for an XML import, or from the BatchDef table of the file in SourceFile for a
    ''' database import. Any other direction adds nothing.
    ''' </summary>
    Public Sub PopFromSrc()
        Dim strName As String
        Dim namesFromXml As List(Of String)
        Dim nError As Integer
        Dim strSource As String
        Dim strDescrip As String
        Dim strSql As String
        Dim rs As KdoRecordset
        ' If admin.xml is missing this branch does nothing and the list stays as it was.
        If (m_nTransferType = TransferDirection.ImportFromXml) Then
            If (HaveAdminDBXML) Then
                If (m_oDbCopy Is Nothing) Then
                    m_oDbCopy = New DbXmlConverter()
                End If
                ' During an XML import the server folder is the destination, so external files and
                ' OCR paths below resolve against it.
                Me.sDestinationDirectory = Me.m_strServerPath
                m_oDbCopy.MappingFile = Me.m_strExePath & "\" & Me.m_strMappingFile
                ' From here a failure jumps to Cleanup, which closes the databases and raises the
                ' error again to the caller.
                On Error GoTo Cleanup
                OpenTheDatabases(Me, True)
                ' Initialize needs dbDest, which OpenTheDatabases has just set to the injected
                ' database.
                m_oDbCopy.Initialize(dbDest)
                m_oDbCopy.CopySamples = Me.bCopySamplePages
                m_oDbCopy.CopySblScripts = Me.bCopySamplePages
                m_oDbCopy.SourceExternalFilesPath = AppendAdminFolder(Me.sSourceDirectory)
                m_oDbCopy.DestExternalFilesPath = AppendAdminFolder(Me.sDestinationDirectory)
                m_oDbCopy.TransferMode = Me.CurTransferMode
                Dim strXmlFile As String = (Me.sSourceDirectory & m_strXmlFile)
                ' Reads the name of every BatchDef entry in the source admin.xml.
                namesFromXml = m_oDbCopy.GetNamesFromXml("BatchDef", strXmlFile, Nothing)
                For Each strName In namesFromXml
                    Me.Add(strName)
                Next
            End If
        ElseIf (m_nTransferType = TransferDirection.ImportFromDB) Then
            ' Called before the error handler is installed, so a missing or empty source directory
            ' reaches the caller directly.
            Me.CheckSourceDirectory()
            On Error GoTo Cleanup
            ' With an empty SourceFile no database is opened, dbSrc stays Nothing and the list is
            ' left unchanged.
            OpenTheDatabases(Me, False)
            If Not dbSrc Is Nothing Then
                ' Only batch classes whose RelVersion is above 2 are offered.
                strSql = "Select * from BatchDef WHERE BatchDef.RelVersion > 2"
                rs = dbSrc.OpenRecordset(strSql)
                While Not rs.EOF
                    ' An error reading one row's name skips that row and the loop continues with
                    ' the next.
                    On Error Resume Next
                    Me.Add(rs.FieldValueString("Name"))
                    On Error GoTo 0
                    rs.MoveNext()
                End While
                rs.Close()
                ' Releases the COM recordset now instead of waiting for garbage collection.
                If Marshal.IsComObject(rs) Then Marshal.ReleaseComObject(rs)

            End If
        End If

' Also reached on normal fall-through with Err.Number 0; then only the databases are closed.
Cleanup:
        ' The error values are copied first because CloseTheDatabases and On Error Resume Next can
        ' reset Err.
        nError = Err.Number
        strSource = Err.Source
        strDescrip = Err.Description
        CloseTheDatabases()
        If nError Then
            On Error Resume Next
            ' Error 122 is not logged but is still raised again below.
            If nError <> 122 Then
                LogMsg("Error:" & CStr(nError) & vbCrLf & "Source:" & strSource & vbCrLf & "Description:" & strDescrip, TraceEventType.Verbose)
            End If
            Err.Raise(nError, strSource, strDescrip)
        End If
    End Sub
    ''' <summary>
    ''' Runs one complete transfer while holding the admin semaphore. The inner Finally rolls back a
    ''' transaction left open by a failed import step and closes the databases; the outer Finally
    ''' releases the semaphore even when opening or checking fails.
    ''' </summary>
    Public Sub Transfer()
        LogMsg("Transfer", TraceEventType.Verbose)
        Dim adminSemaphore As New Galtarix.CaptureDataObjects.AdminSemaphore()
        Dim bDoUser As Boolean
        Try
            adminSemaphore.Seize()

            ' Overrides any direction set earlier: source "C:\Srv" and server "C:\Srv\" both
            ' become "C:\Srv\", compare equal, and the run becomes an export.
            If ArePathsEqual(Me.sSourceDirectory, Me.ServerPath) Then
                Me.m_nTransferType = TransferDirection.ExportToXml
            End If

            ' Fails with error 25001 for an empty directory or with InvalidOperationException for
            ' one that does not exist, before any database is touched.
            CheckDirectories()
            SendMessage(My.Resources.strOpeningDatabase)

            Try
                ' Asking for the destination has no effect in ExportToXml mode, where
                ' OpenTheDatabases leaves dbDest unset.
                OpenTheDatabases(Me, True)
                If m_oDbCopy Is Nothing Then
                    m_oDbCopy = New DbXmlConverter()
                End If
                m_oDbCopy.MappingFile = m_strExePath & "\" & m_strMappingFile
                ' Set here for every Transfer branch, but PopFromSrc never sets it.
                m_oDbCopy.UseUniversalFormat = True

                ' A new map for each run, so old names from a previous Transfer are forgotten.
                m_oOldNameCollection = New Dictionary(Of String, Integer)

                ' A database import honours only the batch class flag; profiles move only in the
                ' two XML directions.
                Select Case Me.m_nTransferType
                    Case TransferDirection.ImportFromDB
                        If ImportExportBatchClassData Then
                            DoBatchClassDataDBImportTransfer()
                        End If
                        Exit Select

                    Case TransferDirection.ImportFromXml
                        ' Each step below commits in its own transaction, so profiles already
                        ' imported stay in place if the batch class import fails later.
                        If ImportExportUserProfile And HaveUserProfiles Then
                            DoUserProfilesImportTransfer()
                        End If
                        ' Records whether KCNS profiles were imported, which is the only case
                        ' where CheckProfilesWithoutBCs runs its query.
                        bDoUser = ImportExportKCNSProfile And HaveKCNSProfiles
                        If bDoUser Then
                            DoKcnsProfilesImportTransfer()
                        End If
                        If ImportExportBatchClassData And HaveAdminDBXML Then
                            DoBatchClassDataXMLImportTransfer()
                        End If

                        ' Runs after the batch class import so that profiles whose batch classes
                        ' were just imported are not reported.
                        CheckProfilesWithoutBCs(bDoUser)
                        Exit Select

                    Case TransferDirection.ExportToXml
                        ' Export checks no Have* property because the source is the database, not
                        ' a folder of XML files.
                        If ImportExportUserProfile Then
                            DoUserProfilesExportTransfer()
                        End If
                        If ImportExportKCNSProfile Then
                            DoKcnsProfilesExportTransfer()
                        End If
                        If ImportExportBatchClassData Then
                            DoBatchClassDataXMLExportTransfer()
                        End If
                        Exit Select
                    ' Reached only if a value outside the three enum members was set.
                    Case Else
                        SendMessage("Unexpected transfer type, aborting")
                        Exit Select
                End Select
            Finally
                If Not dbDest Is Nothing Then
                    ' A transaction is still open only when an import step failed between
                    ' BeginTransaction and CommitTransaction; the rollback drops just that step's
                    ' work.
                    If dbDest.IsInTransaction Then
                        dbDest.RollbackTransaction()
                    End If
                End If
                CloseTheDatabases()
            End Try
        Finally
            If (Not adminSemaphore Is Nothing) Then
                adminSemaphore.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Marks each listed batch class in the source database file, imports all marked classes into
    ''' the admin database in one transaction, and afterwards links each imported class to the
    ''' default profile group.
    ''' </summary>
    Private Sub DoBatchClassDataDBImportTransfer()

        m_oDbCopy.Initialize(dbDest)
        m_oDbCopy.CopySamples = Me.bCopySamplePages
        m_oDbCopy.CopySblScripts = Me.bCopySamplePages
        m_oDbCopy.SourceExternalFilesPath = AppendAdminFolder(Me.sSourceDirectory)
        m_oDbCopy.DestExternalFilesPath = AppendAdminFolder(Me.sDestinationDirectory)

        ' If 5.x Admin work it doesn't have OCR data
        m_oDbCopy.DatabaseType = DbXmlConverter.DorvolinAcDatabaseType.KFXAC_DBTYPE_LOCAL_MS_JET
        m_oDbCopy.SourceOcrDictionaryPath = ""
        m_oDbCopy.DestOcrDictionaryPath = ""

        m_oDbCopy.TransferMode = Me.CurTransferMode

        Dim strName As String
        ' All marked classes import as one unit; a failure leaves the transaction open for
        ' Transfer's Finally to roll back.
        dbDest.BeginTransaction()
        For Each strName In batchClassNames
            SendMessage(My.Resources.strBatchClass & strName)
            m_oDbCopy.MarkMdbSetupObject(dbSrc, "BatchDef", strName)
        Next
        ' Must be set before the import so the converter can record the old names it maps.
        m_oDbCopy.OldNameMap = Me.m_oOldNameCollection
        m_oDbCopy.ImportMarkedSetupObjectsKdo(dbDest)
        dbDest.CommitTransaction()

        ' Runs after the commit, outside the transaction.
        UpdateDefaultProfileGroup(m_oDbCopy.BatchDefsModified)

    End Sub

    ''' <summary>
    ''' Like the database import, but marks classes from admin.xml. Group linking and the optional
    ''' rights import run inside the transaction, and path substitutions run on each imported class
    ''' after the commit.
    ''' </summary>
    Private Sub DoBatchClassDataXMLImportTransfer()
        Dim strName As String
        Dim strXmlFile As String = (Me.sSourceDirectory & Me.m_strXmlFile)

        m_oDbCopy.Initialize(dbDest)
        m_oDbCopy.CopySamples = Me.bCopySamplePages
        m_oDbCopy.CopySblScripts = Me.bCopySamplePages
        m_oDbCopy.SourceExternalFilesPath = AppendAdminFolder(Me.sSourceDirectory)
        m_oDbCopy.DestExternalFilesPath = AppendAdminFolder(Me.sDestinationDirectory)
        m_oDbCopy.TransferMode = Me.CurTransferMode

        ' Assume this is AC5
        m_oDbCopy.DatabaseType = DbXmlConverter.DorvolinAcDatabaseType.KFXAC_DBTYPE_LOCAL_MS_JET
        ' The source OCR folder sits under AdminDB but the destination one does not: source
        ' "D:\Exp" gives "D:\Exp\AdminDB\OcrDict", destination "C:\Srv" gives "C:\Srv\OcrDict".
        m_oDbCopy.SourceOcrDictionaryPath = AppendOcrFolder(AppendAdminFolder(Me.sSourceDirectory))
        m_oDbCopy.DestOcrDictionaryPath = AppendOcrFolder(Me.sDestinationDirectory)

        dbDest.BeginTransaction()
        For Each strName In batchClassNames
            SendMessage(My.Resources.strBatchClass & strName)
            m_oDbCopy.MarkXmlSetupObject(strXmlFile, "BatchDef", strName)
        Next
        m_oDbCopy.OldNameMap = Me.m_oOldNameCollection
        m_oDbCopy.ImportMarkedSetupObjectsKdo(dbDest)
        ' Here the linking is inside the transaction, so a failure in it also rolls back the
        ' imported classes.
        UpdateDefaultProfileGroup(m_oDbCopy.BatchDefsModified)
        ' The rights file is read only when ImportBatchClassAssignmentData was set true;
        ' HaveBatchDefRights lets a caller test for the file first.
        If m_bDoBatchClassAssignmentWork Then
            m_oDbCopy.ImportBatchDefRights(dbDest, m_oDbCopy.BatchDefsModified, Me.sSourceDirectory & cm_strXmlFileBatchDefRights)
        End If
        dbDest.CommitTransaction()
        ' Substitutions use each class's new ID in the destination, after the data is committed.
        For Each BatchDefData As Galtarix.DBCopy.BatchDefModifiedData In m_oDbCopy.BatchDefsModified.Values
            Dim nBatchDefID As Integer = BatchDefData.DestID
            m_oSubstitutions.DoSubstitutions(dbDest, nBatchDefID)
        Next
    End Sub

    ''' <summary>
    ''' Writes Admin.dtd, admin.xml and BatchDefRights.xml into the destination AdminDB folder for
    ''' the listed batch classes, reading everything from dbSrc, which in this mode is the injected
    ''' admin database.
    ''' </summary>
    Private Sub DoBatchClassDataXMLExportTransfer()
        Dim strName As String
        ' CreateDefinitionFiles also reads dbSrc, so it must run after OpenTheDatabases.
        CreateDefinitionFiles(AppendAdminFolder(sDestinationDirectory))
        m_oDbCopy.Initialize(dbDest)
        m_oDbCopy.CopySamples = Me.bCopySamplePages
        m_oDbCopy.CopySblScripts = Me.bCopySamplePages
        m_oDbCopy.SourceExternalFilesPath = AppendAdminFolder(Me.sSourceDirectory)
        m_oDbCopy.DestExternalFilesPath = AppendAdminFolder(Me.sDestinationDirectory)

        ' Pass an empty string since XML exports and XML imports don't really create or susbst images
        m_oDbCopy.SourceOcrDictionaryPath = ""
        ' Unlike the XML import, the exported OCR folder sits under AdminDB, so a later import
        ' finds it at the source AdminDB\OcrDict path.
        m_oDbCopy.DestOcrDictionaryPath = AppendOcrFolder(AppendAdminFolder(Me.sDestinationDirectory))

        m_oDbCopy.TransferMode = Me.CurTransferMode

        m_oDbCopy.DatabaseType = DbXmlConverter.DorvolinAcDatabaseType.KFXAC_DBTYPE_LOCAL_MS_JET

        For Each strName In batchClassNames
            SendMessage(My.Resources.strBatchClass & strName)
            m_oDbCopy.MarkMdbSetupObject(dbSrc, "BatchDef", strName)
        Next

        m_oDbCopy.ExportMarkedSetupObjects(Me.sDestinationDirectory & Me.m_strXmlFile)
        ' Rights are written for every name in the list, whether or not the export above found
        ' that class.
        m_oDbCopy.ExportBatchDefRights(dbSrc, Me.batchClassNames, Me.sDestinationDirectory + Me.cm_strXmlFileBatchDefRights)
    End Sub

    ''' <summary>
    ''' Imports KCNS site profiles from the source folder in a transaction of their own, using
    ''' KCNSTransferMode rather than TransferMode.
    ''' </summary>
    Private Sub DoKcnsProfilesImportTransfer()
        If m_oAcisXml Is Nothing Then
            m_oAcisXml = New AcisDbXmlConverter()
        End If
        m_oAcisXml.CopyAciServer = False
        m_oAcisXml.CopyBatchCatalog = True
        m_oAcisXml.TransferMode = Me.CurKCNSTransferMode

        dbDest.BeginTransaction()
        m_oAcisXml.ImportAcisSiteProfilesFromXml(dbDest, Me.sSourceDirectory & Me.m_strKCNSProfilesXmlFile)
        dbDest.CommitTransaction()
    End Sub
    Private Sub DoKcnsProfilesExportTransfer()
        If m_oAcisXml Is Nothing Then
            m_oAcisXml = New AcisDbXmlConverter()
        End If
        m_oAcisXml.CopyAciServer = False
        m_oAcisXml.CopyBatchCatalog = True
        m_oAcisXml.TransferMode = Me.CurKCNSTransferMode

        m_oAcisXml.ExportAcisSiteProfilesToXml(dbSrc, Me.sDestinationDirectory & Me.m_strKCNSProfilesXmlFile)

    End Sub
    ''' <summary>
    ''' Always uses CreateNewIfNotExist, whatever TransferMode or KCNSTransferMode hold.
    ''' </summary>
    Private Sub DoUserProfilesImportTransfer()
        If m_oAcisXml Is Nothing Then
            m_oAcisXml = New AcisDbXmlConverter()
        End If
        m_oAcisXml.CopyAciServer = False
        m_oAcisXml.CopyBatchCatalog = True
        m_oAcisXml.TransferMode = TransferModes.CreateNewIfNotExist

        dbDest.BeginTransaction()
        m_oAcisXml.ImportUserProfilesFromXml(dbDest, Me.sSourceDirectory & Me.m_strUserProfilesXmlFile)
        dbDest.CommitTransaction()

    End Sub
    ''' <summary>
    ''' TransferMode is not set here, so the reused converter keeps the last value any earlier step
    ''' gave it.
    ''' </summary>
    Private Sub DoUserProfilesExportTransfer()
        If m_oAcisXml Is Nothing Then
            m_oAcisXml = New AcisDbXmlConverter()
        End If
        m_oAcisXml.CopyAciServer = False
        m_oAcisXml.CopyBatchCatalog = True
        m_oAcisXml.ExportUserProfilesToXml(dbSrc, Me.sDestinationDirectory & Me.m_strUserProfilesXmlFile)

    End Sub

    ''' <summary>
    ''' Writes a single batch's setup to the file in DestFile and marks it read-only, independently
    ''' of the name list. It forces export mode, empties the destination directory first, and takes
    ''' no semaphore.
    ''' </summary>
    Public Sub XmlExportBatchClass(ByVal lBatchID As Integer, ByVal lPubBatchDefID As Integer)
        m_nTransferType = TransferDirection.ExportToXml

        ' Deletes and recreates the destination directory, so it exists before CheckDirectories
        ' tests for it.
        Me.CreateEmptyDir(Me.sDestinationDirectory)
        Me.CheckDirectories()
        ' Removes a directory that occupies the path where the export file is to be written.
        Me.CheckFile()
        ' Export mode makes dbSrc the injected admin database; no destination database is needed.
        OpenTheDatabases(Me, False)

        If m_oDbCopy Is Nothing Then
            m_oDbCopy = New DbXmlConverter()
        End If
        m_oDbCopy.MappingFile = m_strExePath & "\" & m_strMappingFile
        m_oDbCopy.CopySamples = True
        m_oDbCopy.CopySblScripts = True
        ' Unlike the folder transfers, external file paths here do not add the AdminDB folder.
        m_oDbCopy.SourceExternalFilesPath = Me.sSourceDirectory
        m_oDbCopy.DestExternalFilesPath = Me.sDestinationDirectory
        m_oDbCopy.SourceOcrDictionaryPath = ""
        m_oDbCopy.DestOcrDictionaryPath = AppendOcrFolder(Me.sDestinationDirectory)
        ' The only place that uses the client database type; every other transfer uses the local
        ' Jet type.
        m_oDbCopy.DatabaseType = DbXmlConverter.DorvolinAcDatabaseType.KFXAC_DBTYPE_CLIENT_PROCNET
        m_oDbCopy.AllowReleaseScripts = True
        m_oDbCopy.UseUniversalFormat = True
        ' The DTD goes into the source directory, while the line below makes the exported XML
        ' refer to it one folder up from the file.
        CreateDefinitionFiles(Me.sSourceDirectory)
        m_oDbCopy.ExportDataDefinitionFile = "..\" & m_strExportSetupDTD
        m_oDbCopy.ExportSetupToXml(dbSrc, Me.m_strDestFile, lPubBatchDefID, lBatchID)
        ' SetAttr replaces all attributes, so the file ends up with ReadOnly only.
        SetAttr(Me.m_strDestFile, FileAttribute.ReadOnly)
        CloseTheDatabases()
    End Sub

    ''' <summary>
    ''' For each batch class the converter reports as modified, finds its name in the BatchDefID
    ''' table by OriginalBatchDefID equal to the new ID and links it to the default profile group.
    ''' Existing links are deleted only when the duplicate status is BatchDefDupImportNew.
    ''' </summary>
    Private Sub UpdateDefaultProfileGroup(ByRef oBatchDefsModified As Dictionary(Of Integer, BatchDefModifiedData))
        For Each DataValue As BatchDefModifiedData In oBatchDefsModified.Values
            Dim intBatchDefID As Integer = DataValue.DestID
            ' FormatValue formats the ID for that table and column before it is joined into the
            ' SQL.
            Dim strSql As String = "SELECT Name FROM BatchDefID WHERE OriginalBatchDefID=" + dbDest.FormatValue("BatchDefID", "OriginalBatchDefID", intBatchDefID)
            Using rs As KcRecordset = New KcRecordset(dbDest.OpenRecordset(strSql))
                ' Reads the Name field of the first row the query returns.
                LinkToDefaultGroupForNewItem(DorvolinTableType.DORVOLIN_BATCH_DEF_TYPE, rs.FieldValueString("Name"), (DataValue.DuplicateStatus = BatchDefModifiedData.BatchDefDuplicateStatus.BatchDefDupImportNew))
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Extracts the archive into the source AdminDB folder; an admin.mdb among the extracted files
    ''' selects a database import from that file, otherwise an XML import.
    ''' </summary>
    Public Sub UnPack(ByVal FileName As String)
        Dim f As String = String.Empty
        Dim m As String = String.Empty
        Dim oExtract As New Extract()
        Dim oADminDir As IO.FileInfo
        Dim oSrcDir As IO.FileInfo

        CheckSourceDirectory()
        SendMessage(My.Resources.strUnpacking & FileName)
        ' FileInfo is used only to get the full path of the folder.
        oADminDir = New IO.FileInfo(String.Format("{0}\{1}", Me.SourceDirectory, "AdminDB"))
        oExtract.ExtractFile(FileName, oADminDir.FullName)
        SendMessage(My.Resources.strUnpackingDone)
        oSrcDir = New IO.FileInfo(String.Format("{0}\admin.mdb", oADminDir.FullName))
        If (Not oSrcDir.Exists) Then
            Me.m_nTransferType = TransferDirection.ImportFromXml
        Else
            Me.m_nTransferType = TransferDirection.ImportFromDB
            Me.SourceFile = oSrcDir.FullName
        End If
    End Sub
    ''' <summary>
    ''' Deletes any existing archive, then removes admin.mdb from the destination AdminDB folder so
    ''' it is not packed, and compresses everything left in that folder.
    ''' </summary>
    Public Sub Pack(ByVal FileName As String)
        Dim f As String = String.Empty
        Dim m As String = String.Empty
        Dim oCompress As New Compress()
        Dim oDirectory As IO.FileInfo

        CheckDestinationDirectory()
        SendMessage(My.Resources.strCompressing & FileName)
        ' File.Delete does not fail when the archive is absent, so a first Pack works.
        System.IO.File.Delete(FileName)
        oDirectory = New System.IO.FileInfo(System.IO.Path.Combine(Me.sDestinationDirectory, ADMIN_DB))
        System.IO.File.Delete(System.IO.Path.Combine(oDirectory.FullName, "admin.mdb"))
        oCompress.CompressFolder(oDirectory.FullName, FileName, "*.*", 0, 130)
        SendMessage(My.Resources.strCompressingDone)
    End Sub

    ''' <summary>
    ''' Removes the first matching entry only, compared case-sensitively; an absent name is ignored.
    ''' </summary>
    Public Sub Remove(ByVal Name As String)
        batchClassNames.Remove(Name)
    End Sub

    Public Sub RemoveAll()
        batchClassNames.Clear()

    End Sub

    Public Sub Add(ByVal Name As String)
        batchClassNames.Add(Name)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Count = batchClassNames.Count
        End Get
    End Property

    ''' <summary>
    ''' Zero-based; an index outside the list throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As String
        Item = batchClassNames.Item(Index)
    End Function

    ''' <summary>
    ''' Removes the directory with all of its contents if it exists, then creates it empty.
    ''' </summary>
    Private Sub CreateEmptyDir(ByVal strDir As String)
        Dim oFileSys As New DorvolinRobustFilesystemClass
        Dim oDirectory As New System.IO.FileInfo(strDir)
        If oFileSys.DirectoryExists(oDirectory.FullName, False) Then
            oFileSys.RemoveDirectory(oDirectory.FullName, True)
        End If
        oFileSys.CreateDirectory(oDirectory.FullName)
    End Sub

    ''' <summary>
    ''' Creates the destination directory with its AdminDB\Scripts and Samples subfolders. Only
    ''' error 25001 (no destination set) reaches the caller; any other failure is passed over.
    ''' </summary>
    Public Sub CreateDestinationDirectory()
        Dim oFileSys As New DorvolinRobustFilesystemClass
        Dim oDest As IO.FileInfo
        Dim oScript As IO.FileInfo
        Dim oSample As IO.FileInfo

        LogMsg("CreateDestinationDirectory", TraceEventType.Verbose)
        ' A destination that is set but missing makes CheckDestinationDirectory throw
        ' InvalidOperationException, whose Err.Number is not 25001, so Cleanup resumes and the
        ' directory is created below.
        On Error GoTo Cleanup
        CheckDirectories()
        On Error GoTo 0

        oDest = New IO.FileInfo(Me.sDestinationDirectory)
        If Not oFileSys.DirectoryExists(oDest.FullName, False) Then
            oFileSys.CreateDirectory(oDest.FullName)
        End If

        ' From here failures creating the subfolders are ignored.
        On Error Resume Next
        oScript = New IO.FileInfo(String.Format("{0}\AdminDB\Scripts", oDest.FullName))
        If Not oFileSys.DirectoryExists(oScript.FullName, False) Then
            oFileSys.CreateDirectory(oScript.FullName)
        End If

        oSample = New IO.FileInfo(String.Format("{0}\Samples", oDest.FullName))
        If Not oFileSys.DirectoryExists(oSample.FullName, False) Then
            oFileSys.CreateDirectory(oSample.FullName)
        End If

        Exit Sub

Cleanup:
        If Err.Number <> 25001 Then
            Resume Next
        End If
        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Sub

    ''' <summary>
    ''' Deletes only the AdminDB subfolder, and any failure in doing so is ignored.
    ''' </summary>
    Private Sub ClearDirectory(ByRef strDir As String)
        Dim oFileSys As New DorvolinRobustFilesystemClass
        Dim oAdminDir As IO.FileInfo
        On Error Resume Next
        oAdminDir = New IO.FileInfo(String.Format("{0}\AdminDB", strDir))
        oFileSys.RemoveDirectory(oAdminDir.FullName, True)
    End Sub

    ''' <summary>
    ''' Any error, including a missing or empty destination, is swallowed, so the caller gets no
    ''' signal.
    ''' </summary>
    Public Sub ClearDestinationDirectory()
        On Error GoTo Cleanup
        Me.CheckDestinationDirectory()
        Me.ClearDirectory(Me.sDestinationDirectory)
        Exit Sub
Cleanup:
    End Sub

    Public Sub ClearSourceDirectory()
        On Error GoTo Cleanup
        Me.CheckSourceDirectory()
        Me.ClearDirectory(Me.sSourceDirectory)
        Exit Sub
Cleanup:
    End Sub

    ''' <summary>
    ''' Must be called before any method that opens databases; the cast fails if the object is not a
    ''' KdoDatabase.
    ''' </summary>
    Public Sub SetDatabase(ByVal oKdoDatabase As IKdoLib.IKdoDatabase)
        Me.m_oKdoDbAdmin = CType(oKdoDatabase, IKdoLib.KdoDatabase)
    End Sub

    ''' <summary>
    ''' Acts only when a directory stands at the export file's path; a plain file there is left
    ''' alone.
    ''' </summary>
    Private Sub CheckFile()
        Dim oFileSys As New DorvolinRobustFilesystemClass
        Dim oDir As System.IO.DirectoryInfo

        LogMsg("CheckFile", TraceEventType.Verbose)
        oDir = New IO.DirectoryInfo(Me.m_strDestFile)
        If oFileSys.DirectoryExists(oDir.FullName, False) Then
            ' The attributes are reset before the directory is removed.
            SetAttr(oDir.FullName, FileAttribute.Normal)
            oFileSys.RemoveDirectory(oDir.FullName, True)
        End If

    End Sub

    Private Sub CheckDirectories()
        LogMsg("CheckDirectories", TraceEventType.Verbose)

        ' Only sends a message; the constructor has already raised 25001 for this case.
        If Me.m_strServerPath = "" Or Me.m_strExePath = "" Then
            SendMessage(My.Resources.strRegistryError)
        End If

        Me.CheckDestinationDirectory()
        Me.CheckSourceDirectory()
    End Sub

    Private Sub CheckDestinationDirectory()
        Dim strError As String = String.Empty

        LogMsg("CheckDestinationDirectory", TraceEventType.Verbose)

        ' An empty destination raises error 25001; a missing one throws InvalidOperationException,
        ' and callers such as CreateDestinationDirectory treat the two differently.
        If (String.IsNullOrEmpty(sDestinationDirectory)) Then
            Err.Raise(25001, My.Resources.strImportExportTitle, My.Resources.strNoDestination)
        End If
        If (Not Directory.Exists(Me.sDestinationDirectory)) Then
            Throw New InvalidOperationException("Destination directory is invalid")
        End If
    End Sub

    Private Sub CheckSourceDirectory()
        Dim oSourceDirectory As DirectoryInfo

        LogMsg("CheckSourceDirectory", TraceEventType.Verbose)
        If Me.sSourceDirectory = "" Then
            Err.Raise(25001, My.Resources.strImportExportTitle, My.Resources.strNoSourceDirectory)
        End If
        oSourceDirectory = New DirectoryInfo(SourceDirectory)
        If (Not oSourceDirectory.Exists) Then
            Throw New InvalidOperationException("Source directory is invalid")
        End If

    End Sub

    ''' <summary>
    ''' Raises 25001 through InitializeACPaths when the install paths are empty; file logging is
    ''' switched on only if its log file already exists now.
    ''' </summary>
    Public Sub New()
        bCopySamplePages = True
        InitializeACPaths()
        m_bVB6Logging = System.IO.File.Exists(mc_strVB6LogFile)
    End Sub

    ''' <summary>
    ''' ImportFromXml: no source, dest is the admin database. ImportFromDB: source is the file in
    ''' SourceFile if set, dest is the admin database when bOpenDest. ExportToXml: source is the
    ''' admin database, no dest. Every caller here passes Me as oWork.
    ''' </summary>
    Private Sub OpenTheDatabases(ByRef oWork As Work, ByRef bOpenDest As Boolean)
        Dim oSrcDirectory As IO.DirectoryInfo = Nothing

        If (Me.m_oKdoDbAdmin Is Nothing) Then
            ' Fails with error 1209 if SetDatabase was never called.
            Err.Raise(1209, "Work.OpenTheDatabases(35)", My.Resources.strDatabaseNotInitialized)
        End If
        m_bOpenedMdbSrc = False
        If Not Me.m_nTransferType = Work.TransferDirection.ImportFromXml Then
            If Me.m_nTransferType = Work.TransferDirection.ImportFromDB Then
                If (oWork.SourceFile <> "") Then
                    oSrcDirectory = New IO.DirectoryInfo(oWork.SourceFile)
                    dbSrc = New IKdoLib.KdoDatabaseClass()
                    dbSrc.ActivatePassword = mc_strKdoDbPassword
                    ' SourceFile holds the admin.mdb path; DirectoryInfo is used only to get its
                    ' full form.
                    dbSrc.OpenOldAdmin(oSrcDirectory.FullName, IDorvolinDb.ACVersionsEnum.ACVersion7)
                    m_bOpenedMdbSrc = True
                End If
            Else
                ' they want to copy the loaded source database
                dbSrc = Me.m_oKdoDbAdmin
            End If
        End If
        ' In ImportFromDB both databases are open at once as separate objects.
        If bOpenDest And (Not Me.m_nTransferType = Work.TransferDirection.ExportToXml) Then ' open the destination database
            dbDest = Me.m_oKdoDbAdmin
        End If

    End Sub

    ''' <summary>
    ''' dbDest is only dropped, because it is always the injected database; dbSrc is closed only
    ''' when this class opened it. Calling this again when both are Nothing does nothing.
    ''' </summary>
    Private Sub CloseTheDatabases()
        If Not dbDest Is Nothing Then
            dbDest = Nothing
        End If

        If Not dbSrc Is Nothing Then
            If dbSrc.IsOpen And m_bOpenedMdbSrc Then
                dbSrc.Close()
                m_bOpenedMdbSrc = False
            End If

            ' Releases the COM wrapper so the opened file is not held until garbage collection.
            If Marshal.IsComObject(dbSrc) Then Marshal.ReleaseComObject(dbSrc)
            dbSrc = Nothing
        End If


    End Sub

    ''' <summary>
    ''' Message passes its string ByRef, but any change a handler makes is discarded here.
    ''' </summary>
    Friend Sub SendMessage(ByVal sMsg As String)
        RaiseEvent Message(sMsg)
    End Sub

    ''' <summary>
    ''' One handler serves the Status events of both converters.
    ''' </summary>
    Private Sub m_oDbCopy_Status(ByRef strMsg As String) Handles m_oDbCopy.Status, m_oAcisXml.Status
        Me.SendMessage(strMsg)
    End Sub

    Private Sub m_oDbCopy_Warning(ByRef strWarning As String) Handles m_oDbCopy.Warning, m_oAcisXml.Warning
        Me.SendMessage(My.Resources.strWarning & strWarning)
    End Sub

    ''' <summary>
    ''' Reads the executable and server paths from AscentInfo; if either is empty, it logs both
    ''' values and raises error 25001, so no object is built without them.
    ''' </summary>
    Private Sub InitializeACPaths()
        m_strExePath = AscentInfo.ExePath
        ServerPath = AscentInfo.ServerPath

        If Me.ServerPath = "" Or Me.m_strExePath = "" Then
            Me.LogMsg(My.Resources.strRegistryError & vbCrLf & "ServerPath=" & m_strServerPath & vbCrLf & "ExePath=" & m_strExePath, TraceEventType.Verbose)

            Err.Raise(25001, My.Resources.strImportExportTitle, My.Resources.strRegistryError)

        End If
    End Sub

    ''' <summary>
    ''' Writes Admin.dtd into strPath from dbSrc's schema, so m_oDbCopy must exist and dbSrc must be
    ''' open first.
    ''' </summary>
    Private Sub CreateDefinitionFiles(ByRef strPath As String)
        Me.m_oDbCopy.DataDefinitionType = DbXmlConverter.DorvolinAcXmlDataDefType.KFXAC_DDT_ADMIN
        Me.m_oDbCopy.ExportDataDefinitionFile = Me.m_strExportSetupDTD
        Me.m_oDbCopy.ExportSetupDataDefinition(Me.dbSrc, strPath & "\Admin.dtd")
    End Sub

    ''' <summary>
    ''' Appends one comma-separated line (time, error value, module, line, message) to the server's
    ''' Logs folder, in a file named by two-digit year and month so each month gets its own file.
    ''' Any failure, such as a missing Logs folder, is ignored.
    ''' </summary>
    Public Sub LogTheError(ByVal ErrMsg As String, ByVal ErrValue As Integer, ByVal LineNo As Integer, ByVal ModuleName As String)
        Dim strLogMsg As String
        Dim f As String

        On Error Resume Next

        f = Me.m_strServerPath
        If Not Right(f, 1) = "\" Then
            f = f & "\"
        End If
        f = f & "Logs\"

        f = f & "ERR_" & Now.ToString("yyMM") & ".TXT"

        strLogMsg = Now.ToString("yyyy-MM-dd HH:mm:ss") & ", " & ErrValue.ToString & ", ASCREL, " & ModuleName & ", " & LineNo.ToString & ", " & ErrMsg

        Using oWriter As New StreamWriter(f, True)
            oWriter.WriteLine(strLogMsg)
        End Using

    End Sub

    ''' <summary>
    ''' Always raises error 438 and does nothing else.
    ''' </summary>
    Public Sub DestRepairCompactDatabase()
        Err.Raise(438)
    End Sub

    ''' <summary>
    ''' E.g. "D:\Exp" becomes "D:\Exp\AdminDB", as a full path.
    ''' </summary>
    Private Function AppendAdminFolder(ByRef strPath As String) As String
        Dim oDbDir As New IO.DirectoryInfo(String.Format("{0}\AdminDB", strPath))
        Return oDbDir.FullName
    End Function

    Private Function AppendOcrFolder(ByRef strPath As String) As String
        Dim OcrDir As New System.IO.DirectoryInfo(String.Format("{0}\" & OCR_PATH, strPath))
        Return OcrDir.FullName
    End Function

    ''' <summary>
    ''' Trims both paths and adds a trailing backslash before comparing, so "C:\Srv" equals "C:\Srv\
    ''' "; under the default Option Compare Binary "C:\srv" and "C:\Srv" still differ.
    ''' </summary>
    Private Function ArePathsEqual(ByVal strPath1 As String, ByVal strPath2 As String) As Boolean
        strPath1 = Trim(strPath1)
        strPath2 = Trim(strPath2)
        If (Not Right(strPath1, 1) = "\") Then
            strPath1 = strPath1 + "\"
        End If
        If (Not Right(strPath2, 1) = "\") Then
            strPath2 = strPath2 + "\"
        End If
        Return (strPath1 = strPath2)
    End Function

    ''' <summary>
    ''' Returns the new ID mapped to an old name during the last Transfer, or -1 if no Transfer has
    ''' run or the name was not mapped; names are matched case-sensitively.
    ''' </summary>
    Public Function GetNewBatchDefIDFromOldName(ByVal strName As String) As Integer
        Dim BatchIdPresent As Integer
        If m_oOldNameCollection Is Nothing Then
            BatchIdPresent = 0
        ElseIf Not m_oOldNameCollection.ContainsKey(strName) Then
            BatchIdPresent = 0
        Else
            BatchIdPresent = 1
        End If
        If BatchIdPresent Then
            Return m_oOldNameCollection(strName)

        Else
            Return (-1)
        End If
    End Function

    ''' <summary>
    ''' The old names that the latest transfer mapped (see GetNewBatchDefIDFromOldName).
    ''' </summary>
    Public ReadOnly Property OldNameCollection() As Galtarix.VBA.Interop.Collection
        Get
            ' Empty before the first Transfer; otherwise a copy of the keys taken when the
            ' property is read.
            If m_oOldNameCollection Is Nothing Then Return New CollectionAdapter()
            Return New CollectionAdapter(New List(Of String)(m_oOldNameCollection.Keys))
        End Get
    End Property

    ''' <summary>
    ''' These checks build their path from sSourceDirectory by concatenation, so they reflect the
    ''' source folder at the time they are read.
    ''' </summary>
    Public ReadOnly Property HaveKCNSProfiles() As Boolean
        Get
            Return System.IO.File.Exists(sSourceDirectory & m_strKCNSProfilesXmlFile)
        End Get
    End Property

    Public ReadOnly Property HaveBatchDefRights() As Boolean
        Get
            Return System.IO.File.Exists(sSourceDirectory & cm_strXmlFileBatchDefRights)
        End Get
    End Property

    Public ReadOnly Property HaveUserProfiles() As Boolean
        Get
            Return System.IO.File.Exists(sSourceDirectory & m_strUserProfilesXmlFile)
        End Get
    End Property

    Private ReadOnly Property HaveAdminDBXML() As Boolean
        Get
            Return System.IO.File.Exists(sSourceDirectory & m_strXmlFile)
        End Get
    End Property

    Public Property ImportExportKCNSProfile() As Boolean
        Get
            ImportExportKCNSProfile = m_bDoKcnsProfilesWork
        End Get
        Set(ByVal bDoKcns As Boolean)
            m_bDoKcnsProfilesWork = bDoKcns
        End Set
    End Property
    Public Property ImportExportUserProfile() As Boolean
        Get
            ImportExportUserProfile = m_bDoUserProfilesWork
        End Get
        Set(ByVal bDoUser As Boolean)
            m_bDoUserProfilesWork = bDoUser
        End Set
    End Property
    ''' <summary>
    ''' Write-only; only the XML batch class import reads it.
    ''' </summary>
    Public WriteOnly Property ImportBatchClassAssignmentData() As Boolean
        Set(ByVal bDoBCAssignments As Boolean)
            m_bDoBatchClassAssignmentWork = bDoBCAssignments
        End Set
    End Property
    Public Property ImportExportBatchClassData() As Boolean
        Get
            ImportExportBatchClassData = m_bDoBatchClassWork
        End Get
        Set(ByVal bDoBc As Boolean)
            m_bDoBatchClassWork = bDoBc
        End Set
    End Property
    Private Sub m_oAcisXml_Status(ByVal strMsg As String)
        Me.SendMessage(strMsg)
    End Sub

    ''' <summary>
    ''' CheckProfilesWithoutBCs calls this directly to report each profile with the warning prefix.
    ''' </summary>
    Private Sub m_oAcisXml_Warning(ByVal strWarning As String)
        Me.SendMessage(My.Resources.strWarning & strWarning)
    End Sub

    ''' <summary>
    ''' Warns once for each profile the stored procedure procGetRSProfWithoutBCs returns; it does
    ''' nothing unless a destination database is open and the flag is set.
    ''' </summary>
    Private Sub CheckProfilesWithoutBCs(ByVal bCheckProfiles As Boolean)
        If Not dbDest Is Nothing And bCheckProfiles Then
            Dim strCmd As String = "procGetRSProfWithoutBCs"
            Using oCommand As KcCommand = New KcCommand(dbDest.GetNewCommand(strCmd, CommandType.KDO_COMMAND_STORED_PROC))
                Using oRs As KcRecordset = New KcRecordset(oCommand.OpenRecordset())
                    Do Until oRs.EOF
                        ' Product tokens are replaced before String.Format puts the profile name
                        ' into {0}.
                        m_oAcisXml_Warning(String.Format(DorvolinResourceManager.ReplaceProductTokens(My.Resources.strCheckProfiles), oRs.FieldValueString("Name")))
                        oRs.MoveNext()
                    Loop
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Runs procLinkToDefaultGroup with the table type, the item name as right ID, and the delete
    ''' flag turned into 1 or 0.
    ''' </summary>
    Private Sub LinkToDefaultGroupForNewItem(ByVal lTableType As Integer, ByVal strRightID As String, ByVal bDeleteRelationships As Boolean)
        Dim strCmd As String = "procLinkToDefaultGroup"
        Using oCommand As KcCommand = New KcCommand(dbDest.GetNewCommand(strCmd, CommandType.KDO_COMMAND_DEFAULT))
            oCommand.AddParameter("lTableType", lTableType, DorvolinParamDataType.TYPE_LONG, DorvolinParamDirection.KDO_PARM_INPUT)
            oCommand.AddParameter("strRightID", strRightID, DorvolinParamDataType.TYPE_TEXT, DorvolinParamDirection.KDO_PARM_INPUT)
            If bDeleteRelationships Then
                oCommand.AddParameter("bDeleteRelationships", 1, DorvolinParamDataType.TYPE_LONG, DorvolinParamDirection.KDO_PARM_INPUT)
            Else
                oCommand.AddParameter("bDeleteRelationships", 0, DorvolinParamDataType.TYPE_LONG, DorvolinParamDirection.KDO_PARM_INPUT)
            End If
            oCommand.Execute(False)
        End Using

    End Sub

    Private m_bVB6Logging As Boolean = False
    Private Const mc_strVB6LogFile As String = "C:\ImpExp.log"
    ''' <summary>
    ''' Always writes to the application log and also appends to the log file when m_bVB6Logging is
    ''' set.
    ''' </summary>
    Private Sub LogMsg(ByVal strMsg As String, ByVal severity As System.Diagnostics.TraceEventType)
        If m_bVB6Logging Then
            FileIO.FileSystem.WriteAllText(mc_strVB6LogFile, strMsg & vbCrLf, True, System.Text.Encoding.UTF8)
        End If
        My.Application.Log.WriteEntry(strMsg, severity)
    End Sub

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Closing the databases also happens on the finalizer path; disposedValue makes a second
        ' call do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                If (Not m_oAcisXml Is Nothing) Then
                    m_oAcisXml.Dispose()
                End If
                If (Not m_oDbCopy Is Nothing) Then
                    m_oDbCopy.Dispose()
                End If
            End If
            Me.CloseTheDatabases()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Dispose already closed everything, so the finalizer is skipped.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
