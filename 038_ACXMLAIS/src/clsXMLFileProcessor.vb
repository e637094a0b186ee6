Imports System.IO
Imports System.Text.RegularExpressions
Imports Galtarix.AscentCaptureModule

''' <summary>
''' The XML import. The import files are named on the command line with /f:file (a wildcard may
''' stand in the file name; a quoted name may hold spaces). Each file holds an ImportSession: the
''' user who imports, and its Batches. Each call of DoProcessFiles takes the first batch not yet
''' Processed, in file name order, into the capture system: the batch with its batch fields and
''' expected totals, its loose pages, its documents (form type, index fields, table rows, pages)
''' and its folders (folder class, index fields, documents, folders). Page files lie under the
''' batch's RelativeImageFilePath, taken from the import file's folder (that folder without one).
''' </summary>
''' <remarks>
''' The batch is then marked Processed and the file saved. An error stops that batch: the element
''' it failed on, and the batch, get the error's code and text (ErrorCode, ErrorMessage), the error
''' is logged and shown, and the batch made so far is deleted unless the session's
''' DeleteBatchOnError is set to false. A cancel from an event handler stops the run; a batch it
''' stops halfway is deleted and stays unprocessed.
''' </remarks>
Public Class clsXMLFileProcessor
    Implements IDisposable

    ''' <summary>An import file is being read (lCurrent of lMax files).</summary>
    Public Event CachingFile(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean)
    ''' <summary>The import cannot run at all; the program ends.</summary>
    Public Event DisplayFinalMessage(ByVal strMsg As String)
    ''' <summary>An error of the import.</summary>
    Public Event DisplayMessage(ByVal strMsg As String, ByRef bCancel As Boolean)
    Public Event ProcessingBatch(ByVal strBatchName As String, ByVal strBatchClassName As String, ByRef bCancel As Boolean)
    ''' <summary>A page file was added to the batch (lCurrent of the batch's lMax).</summary>
    Public Event ProcessingFile(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean)

    Private ReadOnly m_oFormatter As New ErrorFormatter
    Private m_strFileSpec As String
    Private m_nLicInstanceID As Integer

    ' The batch being imported: its image folder, its page count, and what is being done, for the
    ' error that may stop it.
    Private m_strImageFolder As String
    Private m_nPage, m_nPages As Integer
    Private m_eStep As DorvolinAIErr
    Private m_strStep As String
    Private m_oStepElement As clsXmlAIElement

    ''' <summary>The licence instance of the importing program, handed to the capture runtime.</summary>
    Public WriteOnly Property LicInstanceID() As Integer
        Set(ByVal Value As Integer)
            m_nLicInstanceID = Value
        End Set
    End Property

    Public Sub PreProcessCommandLine()
        Dim oMatch As Match = Regex.Match(Command(), "(^|\s)[/-]f:(""(?<file>[^""]*)""|(?<file>\S+))", RegexOptions.IgnoreCase)
        m_strFileSpec = If(oMatch.Success, oMatch.Groups("file").Value, Nothing)
    End Sub

    ''' <summary>Imports the next batch; False when there was none left (or the run was cancelled).</summary>
    Public Function DoProcessFiles() As Boolean
        If m_strFileSpec Is Nothing Then
            RaiseEvent DisplayFinalMessage(m_oFormatter.Format(DorvolinAIErr.NoImportFile))
            Return False
        End If

        Dim strFolder As String = Path.GetDirectoryName(Path.GetFullPath(m_strFileSpec))
        Dim astrFiles() As String = New String() {}
        If Directory.Exists(strFolder) Then
            astrFiles = Directory.GetFiles(strFolder, Path.GetFileName(m_strFileSpec))
            Array.Sort(astrFiles, StringComparer.OrdinalIgnoreCase)
        End If

        Dim bCancel As Boolean
        For i As Integer = 0 To astrFiles.Length - 1
            RaiseEvent CachingFile(i + 1, astrFiles.Length, bCancel)
            If bCancel Then Return False

            Dim oSession As New clsImportSessionElement
            Try
                oSession.LoadFromFile(astrFiles(i))
            Catch ex As Exception
                RaiseEvent DisplayMessage(New ErrorLogger(New ImportLogin).Log(ex, DorvolinAIErr.LoadImportFile, astrFiles(i)), bCancel)
                If bCancel Then Return False
                Continue For
            End Try

            For Each oBatch As clsBatchElement In oSession.Batches
                If Not oBatch.Processed Then
                    Return TakeBatch(oSession, oBatch, astrFiles(i))
                End If
            Next
        Next
        Return False
    End Function

    Private Function TakeBatch(ByVal oSession As clsImportSessionElement, ByVal oBatch As clsBatchElement, ByVal strFile As String) As Boolean
        Dim bCancel As Boolean
        RaiseEvent ProcessingBatch(oBatch.Name, oBatch.BatchClassName, bCancel)
        If bCancel Then Return False

        Dim strFolder As String = Path.GetDirectoryName(strFile)
        m_strImageFolder = If(oBatch.RelativeImageFilePathSpecified, Path.Combine(strFolder, oBatch.RelativeImageFilePath), strFolder)
        m_nPage = 0
        m_nPages = oBatch.Pages.Count + oBatch.DocumentPages.Count
        oBatch.ResetErrorInfo()

        Dim oLogin As New ImportLogin With {.LicInstanceID = m_nLicInstanceID}
        Dim oCapture As ImportBatch = Nothing
        Try
            Doing(DorvolinAIErr.Login, oSession.UserID, oSession)
            oLogin.Login(oSession.UserID, oSession.Password)

            Doing(DorvolinAIErr.CreateBatch, oBatch.Name, oBatch)
            oCapture = oLogin.CreateBatch(oBatch.BatchClassName, oBatch.Name)
            oCapture.Description = oBatch.Description
            If oBatch.PrioritySpecified Then oCapture.Priority = oBatch.Priority
            For Each oField As clsBatchFieldElement In oBatch.BatchFields
                Doing(DorvolinAIErr.SetField, oField.Name, oField)
                oCapture.SetBatchField(oField.Name, oField.Value)
            Next
            For Each oTotal As clsExpBatchTotalElement In oBatch.ExpectedBatchTotals
                If oTotal.ValueSpecified Then
                    Doing(DorvolinAIErr.SetField, oTotal.Name, oTotal)
                    oCapture.SetExpectedTotal(oTotal.Name, oTotal.Value)
                End If
            Next

            For Each oPage As clsPageElement In oBatch.Pages
                AddPage(oCapture, Nothing, oPage)
            Next
            For Each oDocument As clsDocumentElement In oBatch.Documents
                AddDocument(oCapture, Nothing, oDocument)
            Next
            For Each oFolder As clsFolderElement In oBatch.Folders
                AddFolder(oCapture, Nothing, oFolder)
            Next

            Doing(DorvolinAIErr.CloseBatch, oBatch.Name, oBatch)
            oCapture.Close()
        Catch ex As OperationCanceledException
            oCapture.Delete()
            Return False
        Catch ex As Exception
            Dim oLogger As New ErrorLogger(oLogin)
            Dim strMessage As String = oLogger.Log(ex, m_eStep, m_strStep)
            m_oStepElement.SetErrorInfo(m_eStep, strMessage)
            oBatch.SetErrorInfo(m_eStep, strMessage)
            If oCapture IsNot Nothing AndAlso (oSession.DeleteBatchOnError OrElse Not oSession.DeleteBatchOnErrorSet) Then
                Try
                    oCapture.Delete()
                Catch exDelete As Exception
                    oLogger.Log(exDelete, DorvolinAIErr.DeleteBatch, oBatch.Name)
                End Try
            End If
            RaiseEvent DisplayMessage(strMessage, bCancel)
        Finally
            oLogin.Logout()
        End Try

        oBatch.Processed = True
        Try
            oSession.SaveToFile(strFile)
        Catch ex As Exception
            RaiseEvent DisplayMessage(New ErrorLogger(oLogin).Log(ex, DorvolinAIErr.SaveImportFile, strFile), bCancel)
            Return False
        End Try
        Return Not bCancel
    End Function

    Private Sub AddFolder(ByVal oCapture As ImportBatch, ByVal oParent As ImportFolder, ByVal oFolder As clsFolderElement)
        Doing(DorvolinAIErr.CreateFolder, oFolder.FolderClassName, oFolder)
        Dim oNew As ImportFolder = oCapture.CreateFolder(oParent, If(oFolder.FolderClassSpecified, oFolder.FolderClassName, Nothing))
        For Each oField As clsIndexFieldElement In oFolder.IndexFields
            Doing(DorvolinAIErr.SetField, oField.Name, oField)
            oNew.SetIndexField(oField.Name, oField.Value)
        Next
        For Each oDocument As clsDocumentElement In oFolder.Documents
            AddDocument(oCapture, oNew, oDocument)
        Next
        For Each oChild As clsFolderElement In oFolder.Folders
            AddFolder(oCapture, oNew, oChild)
        Next
    End Sub

    Private Sub AddDocument(ByVal oCapture As ImportBatch, ByVal oFolder As ImportFolder, ByVal oDocument As clsDocumentElement)
        Doing(DorvolinAIErr.CreateDocument, oDocument.FormTypeName, oDocument)
        Dim oNew As ImportDocument = oCapture.CreateDocument(oFolder, If(oDocument.FormTypeSpecified, oDocument.FormTypeName, Nothing))
        For Each oField As clsIndexFieldElement In oDocument.IndexFields
            Doing(DorvolinAIErr.SetField, oField.Name, oField)
            oNew.SetIndexField(oField.Name, oField.Value)
        Next
        For Each oTable As clsTableElement In oDocument.Tables
            Dim nRow As Integer = 0
            For Each oRow As clsTableRowElement In oTable.TableRows
                nRow += 1
                For Each oField As clsIndexFieldElement In oRow.IndexFields
                    Doing(DorvolinAIErr.SetField, oField.Name, oField)
                    oNew.SetTableField(oTable.Name, nRow, oField.Name, oField.Value)
                Next
            Next
        Next
        For Each oPage As clsPageElement In oDocument.Pages
            AddPage(oCapture, oNew, oPage)
        Next
    End Sub

    Private Sub AddPage(ByVal oCapture As ImportBatch, ByVal oDocument As ImportDocument, ByVal oPage As clsPageElement)
        Doing(DorvolinAIErr.ImportPage, oPage.ImportFileName, oPage)
        oCapture.ImportPage(oDocument, Path.Combine(m_strImageFolder, oPage.ImportFileName), oPage.OriginalFileName)

        Dim bCancel As Boolean
        m_nPage += 1
        RaiseEvent ProcessingFile(m_nPage, m_nPages, bCancel)
        If bCancel Then Throw New OperationCanceledException()
    End Sub

    ''' <summary>Notes the step being taken, for the error that may stop it.</summary>
    Private Sub Doing(ByVal eStep As DorvolinAIErr, ByVal strStep As String, ByVal oElement As clsXmlAIElement)
        m_eStep = eStep
        m_strStep = strStep
        m_oStepElement = oElement
    End Sub

    ''' <summary>Nothing is held between calls: each batch has its own login.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
