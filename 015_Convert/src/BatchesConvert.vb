' Converts batches from an older installation into the new one. ConvertBatches walks the old batch
' catalog in ExternalBatchID order and skips any batch whose database file already exists in the
' server BatchDB folder. It hands each remaining row to ConvertBatch, which opens the old batch
' database through a factory and lets ConvertDB create the new batch, import its runtime data and
' copy a remote image directory. Init must run first; the system database and the factory are held
' in fields only while ConvertBatches runs. Status and Warning events report each batch and let a
' handler cancel, which rolls back the open system transaction and deletes every batch attempted
' in that run.
Option Strict On
Option Explicit On

Imports Galtarix.DBCopy
Imports System.Runtime.InteropServices

Class BatchesConvert
    Private Const THIS_FILE As String = "BatchConvert"
    Private Const cm_strAdminDB As String = "\AdminDB\"
    Private Const cm_strPubTypes As String = "PubTypes\"
    Private Const cm_strBatchDB As String = "BatchDB"

    Private Const KDOLIB_ACTIVATE_PASSWORD As String = "<KDOLIB_ACTIVATE_PASSWORD>"

    ''' <summary>
    ''' Only eStateComplete is compared against, in UpdateACISQueue, to decide whether the first
    ''' Batch row gets the queue ID.
    ''' </summary>
    Private Enum AbsBatchState
        eStateComplete = 64
        eStateReady = 2
        eStateInProgress = 4
    End Enum

    ' for Batch table
    Private Const cm_strBatch As String = "Batch"
    ''' <summary>
    ''' Table and column names used in queries and FieldValue lookups; they must match the
    ''' destination schema exactly.
    ''' </summary>
    Private Const cm_strQueue As String = "Queue"
    Private Const cm_strBatchDef As String = "BatchDef"
    Private Const cm_strBatchDefID As String = "BatchDefID"
    Private Const cm_strProcessID As String = "ProcessID"
    Private Const cm_strEnabled As String = "Enabled"
    Private Const cm_strState As String = "State"
    Private Const cm_strQueueID As String = "QueueID"
    Private Const cm_strExternalBatchID As String = "ExternalBatchID"
    Private Const cm_strBatchName As String = "BatchName"
    Private Const cm_strPriority As String = "Priority"
    Private Const cm_strClassName As String = "ClassName"
    Private Const cm_strCreationDate As String = "CreationDate"
    Private Const cm_strStationID As String = "StationID"
    Private Const cm_strContainsErrors As String = "ContainsErrors"
    Private Const cm_strBatchGUID As String = "BatchGUID"
    Private Const cm_strValProfileKey As String = "ValProfileKey"
    Private Const cm_strImageDirCopy As String = "ImageDirCopy"
    Private Const cm_strImageDir As String = "ImageDir"
    Private Const cm_strCentralSiteImageDir As String = "CentralSiteImageDir"
    Private Const cm_strActualPages As String = "ActualPages"
    Private Const cm_strActualDocs As String = "ActualDocs"
    Private Const cm_strInternalFlags As String = "InternalFlags"
    Private Const cm_strDescription As String = "Description"
    Private Const cm_strAcisPUtilSignature As String = "AcisPUtilSignature"
    Private Const cm_strInProgressState As String = "InProgressState"
    Private Const cm_strInProgressString As String = "InProgressString"
    Private Const cm_strCreationTimeZone As String = "CreationTimeZone"
    Private Const cm_strCreationSiteGUID As String = "CreationSiteGUID"
    Private Const cm_strCreationSiteName As String = "CreationSiteName"
    Private Const cm_strCreationSiteTZName As String = "CreationSiteTZName"
    Private Const cm_strReceivedDate As String = "ReceivedDate"
    Private Const cm_strReceivedTimeZone As String = "ReceivedTimeZone"
    Private Const cm_strReceivedSiteGUID As String = "ReceivedSiteGUID"
    Private Const cm_strReceivedSiteName As String = "ReceivedSiteName"
    Private Const cm_strReceivedSiteTZName As String = "ReceivedSiteTZName"
    Private Const cm_strOldState As String = "OldState"
    Private Const cm_strLockID As String = "LockID"

    ' New Columns for Courier
    Private Const cm_strNextSiteGUID As String = "NextSiteGUID"
    Private Const cm_strNextSiteName As String = "NextSiteName"

    ''' <summary>
    ''' ProcessID that UpdateACISQueue looks for in the Queue table and adds a row for when none
    ''' exists.
    ''' </summary>
    Private Const cm_lAbsPID_ACIS As Integer = 15000

    ''' <summary>
    ''' bCancel is passed ByRef, so a handler can set it to True; ConvertBatches checks it before
    ''' each catalog row and then stops, rolls back and cleans up.
    ''' </summary>
    Public Event Status(ByVal strStatus As String, ByRef bCancel As Boolean)
    Public Event Warning(ByVal strWarning As String, ByRef bCancel As Boolean)

    Private m_strACServerPath As String
    Private m_strACLocalPath As String
    Private m_strOldACPath As String
    Private m_bRemoteSite As Boolean
    ''' <summary>
    ''' Set by ConvertBatches at the start of a run and cleared at its end; ConvertDB needs it to
    ''' create each batch, so calling ConvertDB outside a run requires it to be set.
    ''' </summary>
    Private m_oKdoDbACSystem As Galtarix.IKdoLib.KdoDatabase
    Private m_eOldACVersion As Galtarix.IDorvolinDb.ACVersionsEnum
    Private m_lServicePackNum As Long
    ''' <summary>
    ''' Chosen in InitOldBatchDatabaseFactory; it decides how an old batch database is opened and
    ''' whether it is closed after conversion.
    ''' </summary>
    Private m_oOldBatchDatabaseFactory As _BatchDatabaseFactory

    Public Sub Init(ByVal strACLocalPath As String, _
                    ByVal strACServerPath As String, _
                    ByVal strOldACPath As String, _
                    ByVal bRemoteSite As Boolean, _
                    ByVal eOldACVersion As Galtarix.IDorvolinDb.ACVersionsEnum, _
                    ByVal lServicePackNum As Long)

        ' Every path gets a trailing backslash here, because later code appends folder names such
        ' as "PubTypes\" by plain concatenation.
        m_strACServerPath = PathFix(strACServerPath)
        m_strACLocalPath = PathFix(strACLocalPath)
        m_strOldACPath = PathFix(strOldACPath)
        m_bRemoteSite = bRemoteSite
        m_eOldACVersion = eOldACVersion
        m_lServicePackNum = lServicePackNum

    End Sub

    Public Sub ConvertBatches(ByRef oKdoDbBatchCatOld As Galtarix.IKdoLib.KdoDatabase, _
                              ByRef oKdoDbACSystem As Galtarix.IKdoLib.KdoDatabase)

        Dim oCustomStringRs As Galtarix.IKdoLib.KdoRecordset
        Dim oBatchCatalogRs As Galtarix.IKdoLib.KdoRecordset
        Dim lBatchID As Integer
        Dim lBatchDefID As Integer
        Dim strBatchName As String
        Dim strBatchClass As String

        Dim strErrMsg As String = String.Empty
        Dim strMsg As String
        Dim bCancel As Boolean

        Dim colBatchIDs As New Collection

        ' This recordset is opened before the Try, so the Finally that closes it applies only once
        ' it exists.
        oBatchCatalogRs = oKdoDbBatchCatOld.OpenRecordset("SELECT BatchCatalog.*, Processes.UniqueID " & _
                                                            "FROM BatchCatalog INNER JOIN Processes " & _
                                                            "ON BatchCatalog.ProcessID = Processes.ProcessID " & _
                                                            "ORDER BY BatchCatalog.ExternalBatchID")


        oCustomStringRs = Nothing
        Try

            ' Opened and released with the catalog recordset, but not passed on by ConvertBatch to
            ' the conversion itself.
            oCustomStringRs = oKdoDbBatchCatOld.OpenRecordset("SELECT * FROM BatchCatCustomStringStorage ORDER BY ExternalBatchID")
            m_oKdoDbACSystem = oKdoDbACSystem
            ' Must come after m_oKdoDbACSystem is set and before the loop, since ConvertBatch
            ' reads the factory for every batch.
            InitOldBatchDatabaseFactory(oKdoDbBatchCatOld)

            ' Batch table
            Do While Not bCancel And Not oBatchCatalogRs.EOF

                lBatchID = CInt(oBatchCatalogRs.FieldValue(cm_strExternalBatchID))
                lBatchDefID = CInt(oBatchCatalogRs.FieldValue(cm_strBatchDefID))

                ' A batch is skipped when its target file already exists, so a rerun after a
                ' partial conversion does not convert it again.
                If Not BatchAlreadExists(lBatchID) Then
                    ' The ID is recorded before conversion, so cancel or exception cleanup also
                    ' removes a batch that was only half created.
                    colBatchIDs.Add(lBatchID)
                    strBatchName = Trim(CStr(oBatchCatalogRs.FieldValue(cm_strBatchName)))
                    strBatchClass = Trim(CStr(oBatchCatalogRs.FieldValue(cm_strClassName)))

                    ' On failure ConvertBatch has already deleted that batch's files and fills
                    ' strErrMsg, which the Warning message includes.
                    If ConvertBatch(oBatchCatalogRs, oCustomStringRs, strErrMsg, lBatchDefID, lBatchID) Then
                        strMsg = String.Format(My.Resources.strConvertBatchSuccess, strBatchName, strBatchClass)

                        RaiseEvent Status(strMsg, bCancel)
                    Else
                        strMsg = String.Format(My.Resources.strConvertBatchFailure, strBatchName, strBatchClass, strErrMsg)

                        RaiseEvent Warning(strMsg, bCancel)
                    End If
                End If
                oBatchCatalogRs.MoveNext()
            Loop

            ' On cancel the still-open system transaction is rolled back, and every batch
            ' attempted in this run is deleted so the system catalog and the batch files stay
            ' consistent.
            If bCancel then 
                If m_oKdoDbACSystem.IsInTransaction then
                    m_oKdoDbACSystem.RollbackTransaction()
                End if
            
                CleanupMdbFiles( colBatchIDs )
            End if
            
            ' Fields are cleared so a later run starts with a fresh factory and system database.
            m_oKdoDbACSystem = Nothing 
            m_oOldBatchDatabaseFactory = Nothing

        Catch ex As Exception
            ' The system database may still be Nothing if the failure came before it was assigned;
            ' the exception is rethrown after rollback and cleanup.
            If m_oKdoDbACSystem IsNot Nothing Then
                If m_oKdoDbACSystem.IsInTransaction Then
                    m_oKdoDbACSystem.RollbackTransaction()
                End If
                m_oKdoDbACSystem = Nothing
            End If
            
            CleanupMdbFiles( colBatchIDs )
            
            Throw
        Finally
            ' Runs on success, cancel and exception alike; COM references are released explicitly
            ' so the underlying recordsets are not held until garbage collection.
            oBatchCatalogRs.Close()
            If Marshal.IsComObject(oBatchCatalogRs) Then Marshal.ReleaseComObject(oBatchCatalogRs)
            If oCustomStringRs IsNot Nothing Then
                oCustomStringRs.Close()
                If Marshal.IsComObject(oCustomStringRs) Then Marshal.ReleaseComObject(oCustomStringRs)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks only for the file, not its content: server path, "BatchDB", then the batch ID as
    ''' eight lowercase hex digits plus ".mdb", so batch 255 gives "000000ff.mdb".
    ''' </summary>
    Private Function BatchAlreadExists(ByVal lBatchID As Integer) As Boolean
        Dim oACConfig As New clsACConfig

        oACConfig.Init(m_strACServerPath, "")
        Dim strConfigFullName As String = System.IO.Path.Combine(System.IO.Path.Combine(m_strACServerPath, cm_strBatchDB), lBatchID.ToString("x8")) & ".mdb"

        Return System.IO.File.Exists(strConfigFullName)
    End Function

    ' NOTE: THIS FUNCTION GETS CALLED ONCE FOR EACH BATCH BY PROVCONV
    ' IT MUST ALREADY BE IN A DB TRANSACTION COMING IN AND SHOULD
    ' RETURN IN A DB TRANSACTION AS WELL.
    Private Function ConvertBatch(ByVal oRS As Galtarix.IKdoLib.KdoRecordset, _
                                  ByVal oCustomStringRs As Galtarix.IKdoLib.KdoRecordset, _
                                  ByRef strErrMsg As String, _
                                  ByVal lPubBatchDefID As Integer, _
                                  ByVal lBatchID As Integer) As Boolean

        Dim bRetVal As Boolean
        Dim strBatchName As String
        Dim strBatchGUID As String
        Dim lValProfileKey As Integer
        Dim oKdoDb As Galtarix.IKdoLib.KdoDatabase
        Dim lOriginalProcessID As Integer

        ' Cleared first so a message left from an earlier failed batch is not reported for this
        ' one.
        strErrMsg = ""

        strBatchName = Trim(CStr(oRS.FieldValue(cm_strBatchName)))
        strBatchGUID = CStr(oRS.FieldValue(cm_strBatchGUID))
        lValProfileKey = CInt(oRS.FieldValue(cm_strValProfileKey))

        ' The factory opens the old batch either from a per-batch .mdb file or from the old system
        ' database.
        oKdoDb = m_oOldBatchDatabaseFactory.GetDatabase(lBatchID, KDOLIB_ACTIVATE_PASSWORD)

        Try

            ' oKdoDb is passed ByRef; on success ConvertDB replaces it with the new destination
            ' database, so the Finally below then closes the destination, not the source.
            ConvertDB(oKdoDb, lPubBatchDefID, lBatchID, strBatchName, strBatchGUID, _
                        lOriginalProcessID)

            bRetVal = True

        Catch ex As Exception

            strErrMsg = ex.Message
            ' Removes the partially created destination batch so a rerun does not skip it in
            ' BatchAlreadExists.
            CleanupBatchFiles(lBatchID)
            bRetVal = False

        Finally
            ' On success oKdoDb is the destination and is always closed; on failure it is still
            ' the source, closed only when the factory reports it should be.
            If bRetVal OrElse m_oOldBatchDatabaseFactory.IsCloseDatabaseAfterConvert() Then
                oKdoDb.Close()
            End If
            If Marshal.IsComObject(oKdoDb) Then Marshal.ReleaseComObject(oKdoDb)
        End Try

        Return bRetVal
    End Function

    ' NOTE: THIS FUNCTION GETS CALLED ONCE FOR EACH BATCH BY PROVCONV
    ' IT MUST ALREADY BE IN A DB TRANSACTION COMING IN AND SHOULD
    ' RETURN IN A DB TRANSACTION AS WELL.
    Public Sub ConvertDB(ByRef oSourceDb As Galtarix.IKdoLib.KdoDatabase, _
                         ByRef lPubBatchDefID As Integer, _
                         ByVal lBatchID As Integer, _
                         ByVal strBatchName As String, _
                         ByVal strBatchGUID As String, _
                         ByRef lOriginalProcessID As Integer)

        Dim oDestination As Galtarix.IKdoLib.KdoDatabase = Nothing
        Dim oConv As DbXmlConverter
        Dim lPubId As Integer
        Dim lPutil As Integer
        Dim oRs As Galtarix.IKdoLib.KdoRecordset
        Dim strImgDirCopy As String
        Dim strQuery As String

        Try

            oConv = New DbXmlConverter
            lPubId = lPubBatchDefID
            ' The converter is set up for a batch database, with counters, release scripts and
            ' samples enabled; external files are read from the old PubTypes folder and written to
            ' the new one.
            oConv.DatabaseType = DbXmlConverter.DorvolinAcDatabaseType.dorvolinDbtBatch
            oConv.IncrementCounters = True
            oConv.AllowReleaseScripts = True
            oConv.CopySamples = True
            oConv.SourceExternalFilesPath = m_strOldACPath & cm_strPubTypes
            oConv.DestExternalFilesPath = m_strACServerPath & cm_strPubTypes
            oDestination = New Galtarix.IKdoLib.KdoDatabase
            oDestination.ActivatePassword = KDOLIB_ACTIVATE_PASSWORD

            ' Creates the destination batch through the system database held in m_oKdoDbACSystem,
            ' using the published batch definition ID.
            oDestination.CreateBatch(m_oKdoDbACSystem, lPubBatchDefID, lBatchID, strBatchName)

            ' A failure of SetPUtil is only reported as a warning; conversion continues. The
            ' Warning event receives a literal False, so a cancel request there does not reach the
            ' loop.
            lPutil = GenerateChallengeResponse()

            If Not oDestination.SetPUtil(lPutil) Then
                RaiseEvent Warning(My.Resources.strErrorUpdatePageLicensing, False)
            End If

            ' The delete and the runtime import run in one destination transaction, so a failing
            ' import leaves no half-imported rows; the Catch rolls it back.
            oDestination.BeginTransaction()

            ' The Batch row just written by CreateBatch is deleted so the import can insert that
            ' batch's row again from the source data.
            oDestination.Execute("DELETE FROM Batch WHERE BatchID = " & lBatchID, False)

            ' Looks like the only "Custom String" we have outside of Page.pageExternalProductionId
            ' and Batch.batchExternalProductionID is some weird one in the BatchCatalog table
            ' called "OldState32768" that used to hold the state if the ACIS Error flag was set.
            ' Don't think we need that one for MICR Repair, just need to note that it exists in
            ' case we run into a different product using custom strings in the future.
            ' When we did the original Release Scripts, we deemed cstPage.pageExternalProductionID
            ' as the main thing we needed, so that check has been moved into the release scripts.
            oConv.ImportRuntimeFromDb2(oSourceDb, oDestination, lPubId, lPubBatchDefID, lBatchID)

            ' Committed before the remote-site update below, so that update is not part of this
            ' transaction.
            oDestination.CommitTransaction()

            ' ImageDirCopy# value from old AC installation that BPO_Import (Remote) wrote
            ' into the ImageDirCopy field in *this* batch's BatchDef record
            If m_bRemoteSite Then
                ' NTS: code taken from 6.1 ACProvConv:BatchDB
                strImgDirCopy = ReadImgDirCopyValue(oSourceDb)


                ' An empty string means either no ImageDirCopy row or any read error, since
                ' ReadImgDirCopyValue swallows exceptions; in both cases nothing is written.
                If strImgDirCopy <> "" Then
                    strQuery = "SELECT * FROM BatchDef WHERE PublishedBatchDefID=" & lPubBatchDefID

                    oRs = oDestination.OpenRecordset(strQuery)

                    Try
                        ' Only the first BatchDef row with the matching published ID is updated;
                        ' with no match nothing changes.
                        If Not oRs.EOF Then
                            oRs.Edit()
                            oRs.FieldValue(cm_strCentralSiteImageDir) = strImgDirCopy
                            oRs.Update()
                        End If
                    Finally
                        oRs.Close()
                        If Marshal.IsComObject(oRs) Then Marshal.ReleaseComObject(oRs)
                    End Try
                End If
            End If

            ' clean up after ourselves
            If m_oOldBatchDatabaseFactory.IsCloseDatabaseAfterConvert() Then
                oSourceDb.Close()
            End If
            If Marshal.IsComObject(oSourceDb) Then Marshal.ReleaseComObject(oSourceDb)
            oSourceDb = oDestination
        Catch ex As Exception
            ' Destination cleanup runs only if it was created; it is rolled back only when its own
            ' transaction is still open, then closed and released before rethrowing.
            If oDestination IsNot Nothing Then
                If oDestination.IsOpen Then
                    If oDestination.IsInTransaction Then
                        oDestination.RollbackTransaction()
                    End If
                    oDestination.Close()
                End If

                If Marshal.IsComObject(oDestination) Then Marshal.ReleaseComObject(oDestination)
            End If
            ' The system transaction stays open for the batches converted before this one; the
            ' exception is rethrown to ConvertBatch.
            Throw
        End Try

    End Sub

    ' Adds batch to Queue table and sets BatchDefID and any other fields
    ' installer doesn't already set to know value
    Private Sub UpdateACISQueue(ByRef oKdoDb As Galtarix.IKdoLib.KdoDatabase)

        Dim oQueueRs As Galtarix.IKdoLib.KdoRecordset
        Dim oRs As Galtarix.IKdoLib.KdoRecordset
        Dim lBatchDefID As Integer
        Dim bNeedsACISQueueRec As Boolean

        ' First checks whether a Queue row for the fixed process ID exists, by row count.
        oQueueRs = oKdoDb.OpenRecordset("SELECT * FROM Queue WHERE ProcessID=" & cm_lAbsPID_ACIS)

        Try
            bNeedsACISQueueRec = oQueueRs.RowCount = 0
        Finally
            oQueueRs.Close()

            If Marshal.IsComObject(oQueueRs) Then Marshal.ReleaseComObject(oQueueRs)
        End Try

        ' The new row copies BatchDefID from the first existing Queue row, so the table must
        ' already hold at least one row or MoveFirst and the read fail.
        If bNeedsACISQueueRec Then
            oQueueRs = oKdoDb.OpenTable(cm_strQueue)
            Try
                oQueueRs.MoveFirst()

                lBatchDefID = CInt(oQueueRs.FieldValue(cm_strBatchDefID))

                oQueueRs.AddNew()

                oQueueRs.FieldValue(cm_strBatchDefID) = lBatchDefID
                oQueueRs.FieldValue(cm_strProcessID) = cm_lAbsPID_ACIS
                oQueueRs.FieldValue(cm_strEnabled) = True

                oQueueRs.Update()
            Finally
                oQueueRs.Close()

                If Marshal.IsComObject(oQueueRs) Then Marshal.ReleaseComObject(oQueueRs)
            End Try
        End If
        ' Only the first row of the Batch table is examined, and it gets the queue ID only when
        ' its State equals eStateComplete.
        oQueueRs = oKdoDb.OpenTable(cm_strBatch)
        Try
            oQueueRs.MoveFirst()

            If CInt(oQueueRs.FieldValue(cm_strState)) = AbsBatchState.eStateComplete Then
                ' No EOF check is needed here: the Queue row for this process ID either existed or
                ' was just added above.
                oRs = oKdoDb.OpenRecordset("SELECT QueueID FROM Queue WHERE ProcessID=" & cm_lAbsPID_ACIS)
                Try
                    oQueueRs.Edit()

                    oQueueRs.FieldValue(cm_strQueueID) = oRs.FieldValue(cm_strQueueID)

                    ' set queue id
                    oQueueRs.Update()
                Finally
                    oRs.Close()

                    If Marshal.IsComObject(oRs) Then Marshal.ReleaseComObject(oRs)
                End Try
            End If
        Finally
            oQueueRs.Close()

            If Marshal.IsComObject(oQueueRs) Then Marshal.ReleaseComObject(oQueueRs)
        End Try
    End Sub

    ' Sets BatchGUID and AcisPUtilSignature in the batch record and PageSignature in the BatchPage records
    Private Sub UpdateBatchMdbFile(ByRef oKdoDb As Galtarix.IKdoLib.KdoDatabase, _
                                   ByVal lBatchID As Integer, _
                                   ByVal strBatchGUID As String)

        Dim oBatchPageRS As Galtarix.IKdoLib.KdoRecordset
        Dim oBatchRs As Galtarix.IKdoLib.KdoRecordset
        Dim oCommand As Galtarix.IKdoLib.KdoCommand

        ' The named "qryDelocalizeBatch" command supplies the batch recordset that receives the
        ' GUID and signature flag.
        oCommand = oKdoDb.GetNewCommand("qryDelocalizeBatch", Galtarix.IKdoLib.CommandType.kDBCommandUpdate)

        Try
            oBatchRs = oKdoDb.OpenCommandRecordset(oCommand)
        Finally
            If Marshal.IsComObject(oCommand) Then Marshal.ReleaseComObject(oCommand)
        End Try

        Try
            oBatchRs.Edit()

            oBatchRs.FieldValue(cm_strBatchGUID) = strBatchGUID

            oBatchRs.Update()

            oBatchRs.FieldValue(cm_strAcisPUtilSignature) = True


            oBatchRs.Update()
        Finally
            If Marshal.IsComObject(oBatchRs) Then Marshal.ReleaseComObject(oBatchRs)
        End Try
        ' Every BatchPage row of this batch gets PageSignature set to True, one row at a time.
        oBatchPageRS = oKdoDb.OpenRecordset("SELECT * FROM BatchPage WHERE BatchID=" & lBatchID)

        Try
            Do While Not oBatchPageRS.EOF
                oBatchPageRS.FieldValue("PageSignature") = True

                oBatchPageRS.Update()

                oBatchPageRS.MoveNext()
            Loop
        Finally
            oBatchPageRS.Close()

            If Marshal.IsComObject(oBatchPageRS) Then Marshal.ReleaseComObject(oBatchPageRS)
        End Try
    End Sub

    Private Function PathFix(ByVal strPath As String) As String

        ' An empty path becomes "\"; a path already ending in a backslash is returned unchanged.
        If Right(strPath, 1) <> "\" Then
            strPath &= "\"
        End If

        Return strPath
    End Function

    Private Sub CleanupMdbFiles(ByVal oColBatchIDs As Collection)
        Dim lBatchID As Integer

        ' Each Collection item is converted back to Integer on the way out, since the IDs were
        ' added as Integer.
        For Each lBatchID In oColBatchIDs
            CleanupBatchFiles(lBatchID)
        Next
    End Sub

    Private Sub CleanupBatchFiles(ByVal lBatchID As Integer)
        Dim oBatchDB As Galtarix.IKdoLib.KdoDatabase = Nothing
        
        Try
            oBatchDB = New Galtarix.IKdoLib.KdoDatabase

            oBatchDB.ActivatePassword = KDOLIB_ACTIVATE_PASSWORD

            ' Exceptions from DeleteBatch are not caught here, so they reach the caller, even when
            ' the caller is itself in a Catch block.
            oBatchDB.DeleteBatch(lBatchID)
        Finally
            If Marshal.IsComObject(oBatchDB) Then Marshal.ReleaseComObject(oBatchDB)
        End Try

    End Sub

    Private Function ReadImgDirCopyValue(ByRef oKdoDb As Galtarix.IKdoLib.KdoDatabase) As String
        ' reads the value written into the ImageDir field of the ImageDirCopy
        ' table of the open database

        Dim strImgDirCopy As String = String.Empty
        Dim oRs As Galtarix.IKdoLib.KdoRecordset

        Try
            ' Any failure, such as a missing table or a null ImageDir value that CStr cannot
            ' convert, ends in the empty string.
            oRs = oKdoDb.OpenRecordset("SELECT * FROM ImageDirCopy")
            Try
                If oRs.EOF <> True Then
                    strImgDirCopy = CStr(oRs.FieldValue(cm_strImageDir))
                End If
            Finally
                oRs.Close()
            End Try
        Catch ex As Exception
            ' just swallow the exception and result in an empty string for now
        End Try

        Return strImgDirCopy

    End Function



    Private Sub InitOldBatchDatabaseFactory(ByRef oOldACSystemDatabase As Galtarix.IKdoLib.KdoDatabase)
        Dim oACConfig As clsACConfig

        oACConfig = New clsACConfig

        oACConfig.Init(m_strACServerPath, "")
        ' The configuration of the new server path decides the source: per-batch Access files
        ' under the old path with the old version, or the old system database passed in, which in
        ' ConvertBatches is the old batch catalog database.
        If oACConfig.AreBatchesInAccess() Then
            Dim oAccessBatchDatabaseFactory As AccessBatchDatabaseFactory

            oAccessBatchDatabaseFactory = New AccessBatchDatabaseFactory
            oAccessBatchDatabaseFactory.Init(m_strOldACPath, m_eOldACVersion)
            m_oOldBatchDatabaseFactory = oAccessBatchDatabaseFactory
        Else
            Dim oACSystemDBFactory As ACSystemBatchDatabaseFactory

            oACSystemDBFactory = New ACSystemBatchDatabaseFactory
            oACSystemDBFactory.Init(oOldACSystemDatabase)
            m_oOldBatchDatabaseFactory = oACSystemDBFactory
        End If
    End Sub

    ''' <summary>
    ''' Derives a value from the current process ID: with ID 1234, the numerator is 1234*4-303 =
    ''' 4633 and the denominator is 70*2+1 = 141. Fix truncates 32.86 to 32. The denominator is at
    ''' least 1, so it never divides by zero.
    ''' </summary>
    Private Function GenerateChallengeResponse() As Integer
        Dim lProcessID As Integer
        Dim lTemp1 As Integer
        Dim lResult As Double
        lProcessID = System.Diagnostics.Process.GetCurrentProcess.Id
        ' Taking the ID modulo 99000 keeps lTemp1 below 99000, so the product with a remainder of
        ' at most 40 stays well inside Integer range.
        lTemp1 = lProcessID Mod 99000
        lResult = Fix(CDbl((lTemp1 * (lTemp1 Mod 41) - lTemp1 Mod 931) / _
                        ((lTemp1 Mod 97) * (lTemp1 Mod 7) + 1)))
        Return CInt(lResult)
    End Function

End Class

''' <summary>
''' Opens old batches from the old system database and reports that they must not be closed after
''' conversion, so ConvertBatch and ConvertDB only release their COM references.
''' </summary>
Class ACSystemBatchDatabaseFactory
    Implements _BatchDatabaseFactory

    Private m_oACSystemDatabase As Galtarix.IKdoLib.KdoDatabase

    ''' <summary>
    ''' The interface members only forward to the public methods of the same name, so both can be
    ''' used.
    ''' </summary>
    Public Function BatchDatabaseFactory_GetDatabase(ByRef lBatchID As Integer, ByRef strActivatePassword As String) As Galtarix.IKdoLib.KdoDatabase Implements _BatchDatabaseFactory.GetDatabase
        Return GetDatabase(lBatchID, strActivatePassword)
    End Function

    Public Function BatchDatabaseFactory_IsCloseDatabaseAfterConvert() As Boolean Implements _BatchDatabaseFactory.IsCloseDatabaseAfterConvert
        Return IsCloseDatabaseAfterConvert()
    End Function

    Public Function GetDatabase(ByRef lBatchID As Integer, ByRef strActivatePassword As String) As Galtarix.IKdoLib.KdoDatabase
        Dim oDB As New Galtarix.IKdoLib.KdoDatabase

        oDB.ActivatePassword = strActivatePassword

        ' Init must have been called first, otherwise the batch is opened against a Nothing system
        ' database.
        oDB.OpenOldBatch(m_oACSystemDatabase, lBatchID)

        Return oDB
    End Function

    Public Function IsCloseDatabaseAfterConvert() As Boolean
        Return False
    End Function

    Public Sub Init(ByRef oACSystemDatabase As Galtarix.IKdoLib.KdoDatabase)
        m_oACSystemDatabase = oACSystemDatabase
    End Sub

End Class

''' <summary>
''' Opens each old batch from its own .mdb file under the old server path, and reports that such
''' databases are closed after conversion.
''' </summary>
Class AccessBatchDatabaseFactory
    Implements _BatchDatabaseFactory

    Private m_strServerPath As String
    Private m_eVersion As Galtarix.IDorvolinDb.ACVersionsEnum

    Public Function BatchDatabaseFactory_GetDatabase(ByRef lBatchID As Integer, ByRef strActivatePassword As String) As Galtarix.IKdoLib.KdoDatabase Implements _BatchDatabaseFactory.GetDatabase
        Return GetDatabase(lBatchID, strActivatePassword)
    End Function

    Public Function BatchDatabaseFactory_IsCloseDatabaseAfterConvert() As Boolean Implements _BatchDatabaseFactory.IsCloseDatabaseAfterConvert
        Return IsCloseDatabaseAfterConvert()
    End Function

    Public Function GetDatabase(ByRef lBatchID As Integer, ByRef strActivatePassword As String) As Galtarix.IKdoLib.KdoDatabase
        Dim strDBPath As String
        Dim oDB As Galtarix.IKdoLib.KdoDatabase

        ' The file path comes from the server path given to Init and the batch ID; Init must run
        ' first, or the empty path and the NONE version from the constructor are used.
        strDBPath = modConvertUtil.GetBatchDBPath(m_strServerPath, lBatchID)

        oDB = New Galtarix.IKdoLib.KdoDatabase

        oDB.ActivatePassword = strActivatePassword

        oDB.OpenOldBatchMdb(strDBPath, m_eVersion)

        Return oDB
    End Function

    Public Function IsCloseDatabaseAfterConvert() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Defaults that are in place until Init replaces them.
    ''' </summary>
    Public Sub New()
        m_strServerPath = String.Empty
        m_eVersion = Galtarix.IDorvolinDb.ACVersionsEnum.IKFXDB_VERSION_NONE
    End Sub

    Public Sub Init(ByRef strServerPath As String, _
                    ByRef eVersion As Galtarix.IDorvolinDb.ACVersionsEnum)
        m_strServerPath = strServerPath
        m_eVersion = eVersion
    End Sub

End Class
