Imports VB = Microsoft.VisualBasic
Imports Galtarix.MSXML.Interop
Imports Galtarix.DBLite
Imports Galtarix.SDK.CaptureInfo

Friend Class frmGeneric
	Inherits System.Windows.Forms.Form
	Private Const THIS_FILE As String = "frmGeneric"
    ''' <summary>
    ''' Values equal the cmbProcessMode indices. UpdateUI turns the mapped value into a Boolean, so
    ''' stateByBatch must stay 0 and stateByDocument nonzero.
    ''' </summary>
    Private Enum cmbBatchProcessStates ' enum for the combo box choices for process type
        stateByBatch = 0
        stateByDocument = 1
    End Enum

    ''' <summary>
    ''' These values go to BatchClose as the new batch state. Their order must match the Ready,
    ''' Suspended, Error items added in frmGeneric_Load, because GetStatusStates maps by index.
    ''' </summary>
    Private Enum cmbStatusStates
        stateRead = 2
        stateSuspended = 8
        stateError = 32
    End Enum

	' Step 1. Declare a member variable of type clsBatchManager
	' We also keep a member variable for the requested batch ID:
	Private m_oBatMan As clsBatchManager
	''' <summary>
	''' Stays 0 unless a numeric /B option is given. A positive value switches the form to the
	''' single-batch path in UpdateUI and closes the form after BatchClose.
	''' </summary>
	Private m_lBatchId As Integer

	<System.STAThread()> Public Shared Sub Main()
		System.Windows.Forms.Application.Run(My.Forms.frmGeneric)
	End Sub

    Public Sub New()
        MyBase.New()
        ' Runs before InitializeComponent, whose ApplyResources calls look resources up under the
        ' thread's current UI culture.
        Galtarix.SDK.CaptureInfo.CaptureInfo.SetThreadUILanguage(System.Threading.Thread.CurrentThread)

        'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
    Private Sub btnCloseBatch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCloseBatch.Click
        Try
            Dim lErrorNum As Integer
            Dim eState As Integer
            ' obtain currently selected state
            Dim lIndex As Integer
            lIndex = cmbState.SelectedIndex
            If lIndex < 0 Then ' if nothing called, set to top of combobox
                lIndex = 0
            End If
            ' close document if document is open

            If m_oBatMan.IsDocumentOpen And Dir(m_oBatMan.XmlDocumentImportFile) <> "" Then
                ' Reached only when a document is open and the document import file exists. VB's
                ' And evaluates both sides, so Dir runs even when no document is open.
                m_oBatMan.DocumentClose()
            End If
            ' close the batch
            ' Step 8. Close the batch deciding on the new state
            ' and specifying the error code in case of a state error.

            eState = GetStatusStates(lIndex)
            ' An empty or non-numeric error number throws here, before BatchClose. The batch stays
            ' open and the Catch reports the conversion error.
            lErrorNum = CInt(txtErrNum.Text)


            ' The string entered in the state box isn't utilized by the samples
			' See Utility class comments
			m_oBatMan.BatchClose(eState, lErrorNum, txtErrString.Text, True)
			

            ' udpate UI to reflect change
            UpdateUI()
            ' A batch requested on the command line is a one-shot run, so the form closes once it
            ' is closed. Otherwise the form stays up for the next batch.
            If m_lBatchId > 0 Then
                Close()
            End If
        Catch
            error_Msgbox("btnCloseBatch_Click")
            UpdateUI()
        End Try

    End Sub
    Private Sub btnCloseDocs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCloseDocs.Click
        Try

			' Step 6. Use the sample manager to close the current document
			m_oBatMan.DocumentClose()

			' udpate UI to reflect change
			UpdateUI()
        Catch
            error_Msgbox("btnCloseDocs_Click")
            UpdateUI()
        End Try
    End Sub
    Private Sub btnCopyDoc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCopyDoc.Click
        Try

            ' copy the file to the exchange file
            FileCopy(m_oBatMan.XmlDocumentExportFile, m_oBatMan.XmlDocumentImportFile)
            ' udpate UI to reflect change
            UpdateUI()
        Catch
            error_Msgbox("btnCopyDoc_Click")
        End Try
    End Sub
    Private Sub btnCorruptBatch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCorruptBatch.Click
        Try
            Dim oAscentXml As clsAscentXml
            ' If the user wants to carry the setup file over, then copy it
            If chkSetup.CheckState Then
                ' CheckState converts to Boolean, so both Checked and Indeterminate copy the setup
                ' file.
                FileCopy(m_oBatMan.XmlSetupExportFile, m_oBatMan.XmlSetupImportFile)
            End If
            ' modify the exchange file
            oAscentXml = New clsAscentXml
            ' Step 4. Assign the XML file to the Ascent XML wrapper object,
            ' retrieve the batch node and change its priority.

            oAscentXml.XmlRuntimeFile = m_oBatMan.XmlRuntimeExportFile
			' Only the import copy carries the change. The export file is read and left as it was.
			oAscentXml.SetAttribute(oAscentXml.GetBatch(), "Priority", "Low", clsAscentXml.acxXmlType.acxRuntimeType)
			oAscentXml.XmlRuntime.save(m_oBatMan.XmlRuntimeImportFile)

            ' udpate UI to reflect change
            UpdateUI()
        Catch
            error_Msgbox("btnCorruptBatch_Click")
        End Try
    End Sub
    Private Sub btnCorruptDoc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCorruptDoc.Click
        Try
            Dim oAscentXml As clsAscentXml
            ' modify the exchange file
            oAscentXml = New clsAscentXml
            ' Step 5. Assign the document XML file to the Ascent XML wrapper object,
            ' retrieve the document nodes and change its confidence level.

            oAscentXml.XmlRuntimeDocumentsFile = m_oBatMan.XmlDocumentExportFile
			' Only the first document node is changed.
			oAscentXml.SetAttribute(oAscentXml.GetDocuments().item(0), "Confidence", "None", clsAscentXml.acxXmlType.acxDocumentType)
			oAscentXml.XmlRuntimeDocuments.save(m_oBatMan.XmlDocumentImportFile)

            ' udpate UI to reflect change
            UpdateUI()
        Catch
            error_Msgbox("btnCorruptDoc_Click")
        End Try
    End Sub
    Private Sub btnOpenDocs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOpenDocs.Click
        Try
            Dim nDocumentCount As Short
            Dim nStartDoc, nEndDoc As Short

            'udpate the document count in case
            nDocumentCount = m_oBatMan.DocumentCount
            'validate the start and end documents
            If txtStartDoc.Text = "" Then
                If txtEndDoc.Text <> "" Then
                    MsgBox("Please specify a starting value.")
                    Exit Sub
                Else
                    ' -1 marks a field the user left blank. With neither field filled, both bounds
                    ' are passed as -1.
                    nStartDoc = -1
                    nEndDoc = -1
                End If
            Else
                ' Accepted range is 1 to DocumentCount. Text that is non-numeric or outside the
                ' Short range throws on CShort and lands in the Catch. Example: with 5 documents,
                ' start 2 and a blank end pass (2, -1).
                If CShort(txtStartDoc.Text) > nDocumentCount Or CShort(txtStartDoc.Text) < 1 Then
                    MsgBox("Please enter a starting value between 1 and " & nDocumentCount & ".")
                    Exit Sub
                Else
                    nStartDoc = CShort(txtStartDoc.Text)
                    If txtEndDoc.Text <> "" Then
                        ' The end must lie between the start and DocumentCount. Start 3 and end 2
                        ' are rejected.
                        If CShort(txtEndDoc.Text) > nDocumentCount Or CShort(txtEndDoc.Text) < nStartDoc Then
                            MsgBox("Please enter an ending value between " & txtStartDoc.Text & " and " & nDocumentCount & ".")
                            Exit Sub
                        Else
                            nEndDoc = CShort(txtEndDoc.Text)
                        End If
                    Else
                        nEndDoc = -1
                    End If
                End If
            End If

			' Step 5. For each document to open with the sample manager,
			' call DocumentOpen() passing the document index.

			m_oBatMan.DocumentOpen(nStartDoc, nEndDoc)

			' udpate UI to reflect change
			UpdateUI()
        Catch
            error_Msgbox("btnOpenDocs_Click")
        End Try
    End Sub
    Private Sub btnOpenNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOpenNext.Click
        Try
            ' False means nothing was opened. The Finally block refreshes the UI either way.
            If m_oBatMan.BatchOpenNext(GetBatchProcessStates(cmbProcessMode.SelectedIndex), True) = False Then
                error_Msgbox("btnOpenNext_Click", "No batches available")
            End If
        Catch
            error_Msgbox("btnOpenNext_Click")
        Finally
            ' udpate UI to reflect change
            UpdateUI()
        End Try
    End Sub
    Private Sub btnOpenSpecific_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOpenSpecific.Click
        Try
            ' Enabled only when m_lBatchId is positive, so 0 is never passed here from the UI.
            If m_oBatMan.BatchOpen(m_lBatchId, GetBatchProcessStates(cmbProcessMode.SelectedIndex)) Then
                ' udpate UI to reflect change
                UpdateUI()
            Else
                error_Msgbox("btnOpenSpecific_Click", "Batch not available")
            End If
        Catch
            error_Msgbox("btnOpenSpecific_Click")
        End Try
    End Sub
    Private Sub btnSelect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSelect.Click
        Try
			If m_oBatMan.BatchSelect(GetBatchProcessStates(cmbProcessMode.SelectedIndex)) = False Then
                error_Msgbox("btnSelect_Click", "No batch selected or available")
			End If
        Catch
            error_Msgbox("btnSelect_Click")
        Finally
            ' udpate UI to reflect change
            UpdateUI()
        End Try
    End Sub
    Private Sub btnCopyBatch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCopyBatch.Click
        Try
            ' If the user desires to carry over the setup file then copy it
            If chkSetup.CheckState Then
                FileCopy(m_oBatMan.XmlSetupExportFile, m_oBatMan.XmlSetupImportFile)
            End If
			' Step 5. If refile has succeeded, copy the XML files created by
			' the Galtarix described earlier to the the input files
			' Note this is BROKEN for multipage and multidocument batches!!!

            FileCopy(m_oBatMan.XmlRuntimeExportFile, m_oBatMan.XmlRuntimeImportFile)

            ' udpate UI to reflect change
            UpdateUI()
        Catch
            error_Msgbox("btnCopyBatch_Click")
        End Try
    End Sub
	Private Sub chkSetup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSetup.CheckStateChanged
		If chkSetup.CheckState Then
			' Relative names resolve against the process's current directory, as do the other
			' exchange file names and the Dir checks in UpdateUI.
			m_oBatMan.XmlSetupExportFile = "SuExport.xml"
			m_oBatMan.XmlSetupImportFile = "SuImport.xml"
		Else
			m_oBatMan.XmlSetupExportFile = ""
			m_oBatMan.XmlSetupImportFile = ""
		End If
	End Sub

	Private Sub btnGetCustomString_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnGetCustomString.Click
		Try

			' Step 7. Check and see which batch is active and then use either the batch
			' object or the batch manager to get a batch custom string.

            Dim strName As String = Me.txtCustomStringName.Text
            Dim strValue As String
			If Not (m_oBatMan.ActiveBatch Is Nothing) Then
                strValue = m_oBatMan.ActiveBatch.CustomStorageString(strName)
			Else
                ' With no active batch, this button is enabled only when a batch ID was given on
                ' the command line.
                strValue = m_oBatMan(m_lBatchId, strName)
            End If
            Me.txtCustomStringValue.Text = strValue

		Catch
			error_Msgbox("btnGetCustomString_Click")
		End Try
	End Sub

	Private Sub btnSetCustomString_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSetCustomString.Click
		Try

			' Step 6. Set a custom string on the currently active batch object
            Dim strName As String = Me.txtCustomStringName.Text
            ' The button is enabled only while a batch is active, so ActiveBatch is set here.
            Me.m_oBatMan.ActiveBatch.CustomStorageString(strName) = Me.txtCustomStringValue.Text

		Catch
            error_Msgbox("btnSetCustomString_Click")
		End Try
	End Sub

	Private Sub btnCreatePage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCreatePage.Click
		Try
            If Not PageFileIsValid() Then
                Exit Sub
            End If
            ' Step 8. Open the XML runtime exchange file.
            Dim oAscentXml As clsAscentXml = New clsAscentXml
			oAscentXml.XmlRuntimeFile = m_oBatMan.XmlRuntimeImportFile

            ' Step 9. Check how the user wants to import the page (as a separate document
            ' or as part of the last document) and then retrieve the appropriate page node.
            Dim oDocsNode As IXMLDOMNode
            Dim oPageNode As IXMLDOMNode

            ' Unchecked adds the page to the loose pages. Checked appends a new Document with its
            ' own Pages element under Documents and puts the page there.
            If chkNewDocument.CheckState = CheckState.Unchecked Then
                oPageNode = oAscentXml.GetLoosePagesNode
            Else
                oDocsNode = oAscentXml.GetDocumentsNode
                Dim oDocNode As IXMLDOMNode = oAscentXml.CreateElement("Document")
                oDocsNode.appendChild(oDocNode)
                oPageNode = oAscentXml.CreateElement("Pages")
                oDocNode.appendChild(oPageNode)
            End If

            ' Step 10. Create a page node with the specified image file name.

            Dim sExtension As String = String.Empty
            ' The extension is the text after the last dot of the whole path, uppercased.
            ' "scan.tif" gives "TIF" and no Extension attribute. "C:\v1.2\scan" gives "2\SCAN". A
            ' name with no dot gives an empty Extension attribute.
            Dim nPos As Integer = InStrRev(txtPageFile.Text, ".")
            If nPos > 0 Then
                ' convert extension to uppercase before assignement.
                sExtension = UCase(Mid(txtPageFile.Text, nPos + 1))
            End If
            Dim oPageElem As IXMLDOMElement = oAscentXml.CreateElement("Page")
            oPageElem.setAttribute("ImageFile", txtPageFile.Text)
            ' Any page that gets an Extension attribute, even an empty one, is listed by
            ' GetNonImageFiles.
            If sExtension <> "TIF" Then
                oPageElem.setAttribute("Extension", sExtension)
            End If
            oPageNode.appendChild(oPageElem)

            ' Step 11. Write out the exchange file.
            oAscentXml.WriteXmlRuntimeFile(m_oBatMan.XmlRuntimeImportFile)

            ' we're done :-)
        Catch
            error_Msgbox("btnCreatePage_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Opening the file for input proves it exists and is readable. Any failure shows a message and
    ''' returns False. The handle is closed right away so the file is not held open.
    ''' </summary>
    Private Function PageFileIsValid() As Boolean
        Dim nFile As Short = 0
        Dim bIsValid As Boolean
        Try
            nFile = FreeFile()
            FileOpen(nFile, txtPageFile.Text, OpenMode.Input)
            If nFile = 0 Then
                MsgBox("Invalid page file.")
            Else
                bIsValid = True
                FileClose(nFile)
            End If
        Catch oException As Exception
            MsgBox("Invalid page file: " & oException.Message())
        End Try
        Return bIsValid
    End Function
    Private Sub btnPageBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnPageBrowse.Click
        Try

            ' Seeding FileName keeps the current text when the dialog is cancelled, since the
            ' result of ShowDialog is not checked.
            cdFileDialog.FileName = txtPageFile.Text
            cdFileDialog.Filter = "All Files (*.*)|*.*"
            cdFileDialog.ShowDialog()
            txtPageFile.Text = cdFileDialog.FileName
        Catch
            error_Msgbox("btnPageBrowse_Click")
        End Try
    End Sub
    Private Sub Form_Initialize()
        Try
            ' Step 3. Instantiate the batch manager
            ' and set the event handler
            m_oBatMan = New clsBatchManager
			' If login fails, the handler is never attached and the Catch closes the form.
			m_oBatMan.LoginToRuntimeSession("Galtarix.Sample")
			AddHandler m_oBatMan.BatchAvailable, AddressOf m_oBatMan_BatchAvailable
            ' set the exchange file names
            m_oBatMan.XmlRuntimeExportFile = "RtExport.xml"
            m_oBatMan.XmlRuntimeImportFile = "RtImport.xml"
            m_oBatMan.XmlDocumentExportFile = "DcExport.xml"
            m_oBatMan.XmlDocumentImportFile = "DcImport.xml"

            ' check if we have a batch ID
            Dim oCmdLine As clsCmdLine = New clsCmdLine
            If oCmdLine.IsOption("B") Then
                ' Val reads only a leading number, so "12x" gives 12 and non-numeric text gives 0,
                ' which means no batch requested. A value past Integer range throws and closes the
                ' form.
                m_lBatchId = CInt(VB.Val(oCmdLine.GetOptionParameter("B")))
            End If
        Catch
            error_Msgbox("Form_Initialize")
            Me.Close()
        End Try
    End Sub
    Private Sub frmGeneric_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try

            ' We're ready to go
            Form_Initialize()

            ' Populate the state combo box
            cmbState.Items.Add("Ready")
            cmbState.Items.Add("Suspended")
            cmbState.Items.Add("Error")

            ' On a DropDownList, setting Text selects the matching item, giving index 0.
            ' btnCloseBatch relies on this for a valid index.
            cmbState.Text = "Ready"

            ' process the command line options
            ' Populate the process type combo box
            cmbProcessMode.Items.Add("By Batch")
            cmbProcessMode.Items.Add("By Document")
            ' Leaves SelectedIndex at 0 before UpdateUI runs. GetBatchProcessStates throws on -1.
            cmbProcessMode.Text = "By Batch"

            ' Set default state for controls
            UpdateUI()
        Catch
            error_Msgbox("Form_Load")
        End Try
    End Sub
	Private Sub frmGeneric_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        Try
            ' Close the active batch if it's open and
            ' release the Ascent Management System interface

            If Not m_oBatMan.ActiveBatch Is Nothing Then
                ' Closes an open batch through the same path as the button, using the state and
                ' error number currently shown. Failures are reported by that handler's own Catch.
                btnCloseBatch_Click(btnCloseBatch, New System.EventArgs())
            End If

            RemoveHandler m_oBatMan.BatchAvailable, AddressOf m_oBatMan_BatchAvailable
            m_oBatMan.ReleaseComObjects()

            ' don't have a batch, open, release the ASMsg object
            Dim oMsg As clsAscentMsg = New clsAscentMsg
            oMsg.Post()
        Catch
            error_Msgbox("Form_Unload")
        End Try
    End Sub
    ''' <summary>
    ''' Enables controls from four facts: a batch is active, a batch ID was requested, the runtime
    ''' import file exists, and in by-document mode the document count is nonzero.
    ''' </summary>
    Private Sub UpdateUI()
        Dim bState, bAvailable As Boolean
        Dim bCloseBatch As Boolean = False
        Dim bIsOpen As Boolean 'indicates a document is open
        Dim bByDocument As Boolean
        Dim bImport, bCloseDoc As Boolean
        Dim bGotBatch As Boolean

        If m_oBatMan.ActiveBatch Is Nothing Then
            bState = False
            lblProcess.Text = "Process Batch: "
            If m_lBatchId > 0 Then
                bGotBatch = True
                btnOpenSpecific.Text = "Open Batch " & m_lBatchId
            End If
        Else
            bState = True
            lblProcess.Text = "Process Batch: " & m_oBatMan.ActiveBatch.Name
            If Dir(m_oBatMan.XmlRuntimeImportFile) <> "" Then
                ' Closing the batch and adding pages both need RtImport.xml to exist first.
                bCloseBatch = True
            End If
        End If

        lblDocCount.Text = ""
        bCloseDoc = False

        bByDocument = CBool(GetBatchProcessStates(cmbProcessMode.SelectedIndex))
        bImport = bByDocument And bState
        If bImport Then
            lblDocCount.Text = CStr(m_oBatMan.DocumentCount)
            ' Compares the label text with the number 0 by implicit conversion. An empty batch
            ' disables the document controls.
            If lblDocCount.Text = 0 Then
                bImport = False
            End If
            bIsOpen = m_oBatMan.IsDocumentOpen
            If Dir(m_oBatMan.XmlDocumentImportFile) <> "" Then
                bCloseDoc = True
            End If
        End If

        bAvailable = (m_oBatMan.AvailableBatchCount > 0)

        ' Open Next and Select serve only runs without a requested batch ID. Open Specific serves
        ' only runs with one.
        btnOpenNext.Enabled = Not bState And Not bGotBatch And bAvailable
        btnSelect.Enabled = Not bState And Not bGotBatch And bAvailable
        btnOpenSpecific.Enabled = Not bState And bGotBatch And bAvailable
        btnCopyBatch.Enabled = bState
        btnCorruptBatch.Enabled = bState
        cmdReleaseStat.Enabled = bState
        btnCloseBatch.Enabled = bCloseBatch
        chkSetup.Enabled = Not bState
        cmbProcessMode.Enabled = Not bState
        cmdNonImageFiles.Enabled = bState

        ' Reading is allowed before the batch is opened when an ID is known. Writing needs the
        ' active batch.
        btnGetCustomString.Enabled = bState Or bGotBatch
        btnSetCustomString.Enabled = bState
        btnCreatePage.Enabled = bCloseBatch
        btnPageBrowse.Enabled = bCloseBatch

        btnOpenDocs.Enabled = bImport And Not bIsOpen
        txtStartDoc.Enabled = bImport And Not bIsOpen
        txtEndDoc.Enabled = bImport And Not bIsOpen
        btnCopyDoc.Enabled = bImport And bIsOpen
        btnCorruptDoc.Enabled = bImport And bIsOpen
        btnCloseDocs.Enabled = bImport And bCloseDoc

    End Sub
	Private Sub error_Msgbox(ByVal strFunction As String, Optional ByVal strError As String = "")
        If Len(strError) = 0 Then
            ' Err still holds the error from the caller's Catch. Call this before anything else
            ' can reset Err, or the message shows the wrong error.
            strError = "Error #" & Err.Number & " occurred in " & Err.Source & vbCrLf & vbCrLf & Err.Description
        End If

        MsgBox(strError, MsgBoxStyle.Critical, Text & " : " & THIS_FILE & "." & strFunction)
    End Sub

    Private Sub cmdNonImageFiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNonImageFiles.Click
        Try
            Dim oNonImages As Collection = GetNonImageFiles()
            ' display the form that will ask the client how to handle non-image files here.
            If oNonImages.Count > 0 Then
                Dim oForm As frmNonImageFiles = New frmNonImageFiles
                oForm.FillNonImageFilesList(oNonImages)
                oForm.ShowDialog()
            Else
                MsgBox("No non-image files found in the batch.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information)
            End If
            oNonImages = Nothing
        Catch
            error_Msgbox("cmdNonImageFiles_Click")
            UpdateUI()
        End Try
    End Sub

    ''' <summary>
    ''' Pages in documents come first, in file order, then loose pages. A page counts only if it has
    ''' an Extension attribute, whatever its value.
    ''' </summary>
    Private Function GetNonImageFiles() As Collection
        Dim oImageFiles As New Collection
        Dim oAscentXml As clsAscentXml = New clsAscentXml
        Dim oListNodes As IXMLDOMNodeList
        Dim oPageNodes As IXMLDOMNodeList
        Dim oDocument As IXMLDOMNode
        Dim oPage As IXMLDOMNode
        Dim oAttrib As IXMLDOMNode

        ' Step 6. Use the XML wrapper and the BTI batch object to build a
        ' collection containing any non-image file associated with the batch.

        oAscentXml.XmlRuntimeFile = m_oBatMan.XmlRuntimeExportFile

        For Each oDocument In oAscentXml.GetDocuments()
            oPageNodes = oDocument.selectNodes("Pages/Page")
            For Each oPage In oPageNodes
                oAttrib = oPage.attributes.getNamedItem("Extension")
                If Not oAttrib Is Nothing Then
                    oImageFiles.Add(oAscentXml.GetImageFile(oPage, m_oBatMan.ActiveBatch))
                End If
            Next
        Next

        oListNodes = oAscentXml.GetLoosePages
        For Each oPage In oListNodes
            oAttrib = oPage.attributes.getNamedItem("Extension")
            If Not oAttrib Is Nothing Then
                oImageFiles.Add(oAscentXml.GetImageFile(oPage, m_oBatMan.ActiveBatch))
            End If
        Next
        GetNonImageFiles = oImageFiles

    End Function

    Private Sub cmdReleaseStat_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReleaseStat.Click
        Dim oAscentXml As clsAscentXml = New clsAscentXml
        Dim oDocument As IXMLDOMNode
        Dim oDocElem As IXMLDOMElement
        Dim nCount As Integer
        Dim sReleased As String

        oAscentXml.XmlRuntimeFile = m_oBatMan.XmlRuntimeExportFile
        nCount = 1
        For Each oDocument In oAscentXml.GetDocuments()
            oDocElem = oDocument
            ' Only the value "1" counts as released. Documents are numbered from 1 in file order.
            If oDocElem.getAttribute("Released") <> "1" Then
                sReleased = "Not Released"
            Else
                sReleased = "Released"
            End If
            MsgBox("Doc #" & nCount & " " & sReleased)
            nCount = nCount + 1
        Next
    End Sub

    ''' <summary>
    ''' Index 0, 1, 2 maps to Ready, Suspended, Error. Any other index throws, which btnCloseBatch
    ''' reports without closing the batch.
    ''' </summary>
    Private Function GetStatusStates(ByVal stateNumber As Integer) As cmbStatusStates
        Dim rslt As cmbStatusStates
        Select Case stateNumber
            Case 0
                rslt = cmbStatusStates.stateRead
            Case 1
                rslt = cmbStatusStates.stateSuspended
            Case 2
                rslt = cmbStatusStates.stateError
            Case Else
                Throw New ApplicationException("Unknown state number")
        End Select
        Return rslt
    End Function

    ''' <summary>
    ''' Index 0 maps to by batch and 1 to by document. Any other index, including -1 for no
    ''' selection, throws.
    ''' </summary>
    Private Function GetBatchProcessStates(ByVal stateProcess As Integer) As cmbBatchProcessStates
        Dim rslt As cmbBatchProcessStates
        Select Case stateProcess
            Case 0
                rslt = cmbBatchProcessStates.stateByBatch
            Case 1
                rslt = cmbBatchProcessStates.stateByDocument
            Case Else
                Throw New ApplicationException("Unknown process state")
        End Select
        Return rslt
    End Function

    Private Sub m_oBatMan_BatchAvailable()
        UpdateUI()
    End Sub
End Class
