' Edits the PDF release settings held by a settings object, which is loaded from the release setup
' data and written back to it on Apply. The constructor fills the fixed combo lists, calls
' SetupLoad, then Refresh_Renamed copies the settings into the combo boxes, check boxes, text
' boxes and a four-row document-info grid. Validate copies the controls back and calls
' SetupValidate; on failure it records the error text and the control to focus. Apply validates
' only when enabled, then saves. The capture notifier is initialized against the workgroup hub
' only while dictionaries and workflows are listed, and change handlers set the Dirty flag.
#Region "Namespaces"
Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.Compatibility
#End Region

Public Class frmAdobeAcrobatSetup
    Inherits System.Windows.Forms.Form
#Region "Private_Variables"
    ''' <summary>
    ''' Set to True by the change handlers below and never cleared inside this class; callers read
    ''' and reset it through Dirty.
    ''' </summary>
    Private m_fDirty As Boolean
    ''' <summary>
    ''' Holds every persisted PDF option. It is loaded in the constructor, reset by RestoreDefaults
    ''' and written out by Apply; the controls are only a view of it.
    ''' </summary>
    Private m_oPdfFront As New Galtarix.PdfLib4.Interop.clsCAPPdfFront

    Private m_setupData As Galtarix.ReleaseLib.ReleaseSetupData

    ''' <summary>
    ''' The image format has no control, so it is read in Refresh_Renamed, kept here and written
    ''' back unchanged in Validate unless a caller sets PDFInputImageType.
    ''' </summary>
    Private m_ImageFormatType As Galtarix.CapLib4.Interop.CAP_IMAGE_FORMAT
    ''' <summary>
    ''' The output folder and machine have no controls either; they make the same round trip so
    ''' Validate does not blank them.
    ''' </summary>
    Private m_strPDFOutputFolder As String
    Private m_strPDFOutputMachine As String

    ''' <summary>
    ''' Last return code from a notifier call; the code treats 1 as success and anything else as
    ''' failure.
    ''' </summary>
    Private Status As Integer
    Private WithEvents m_Notifier As Galtarix.Notifier.Interop.CaptureNotifier

    ''' <summary>
    ''' The control to focus after a failed Validate; Nothing after a successful one, which makes
    ''' SetValidateFocus throw.
    ''' </summary>
    Private m_oValidateErrorControl As Control

    Private m_strValidateError As String

    ''' <summary>
    ''' Row the grid selects on Enter: 0 after the language combo was entered and the last row after
    ''' the dictionary combo, so the row chosen depends on which neighbour had focus last.
    ''' </summary>
    Private m_docInfoSelectedIndex As Integer

    ''' <summary>
    ''' These indexes must match the order the four Link rows are added in the constructor: title,
    ''' subject, author, keywords.
    ''' </summary>
    Private Const PDF_TITLE_IDX As Short = 0
    Private Const PDF_SUBJECT_IDX As Short = 1
    Private Const PDF_AUTHOR_IDX As Short = 2
    Private Const PDF_KEYWORDS_IDX As Short = 3

    ''' <summary>
    ''' Destination names stamped on each header link in Validate.
    ''' </summary>
    Private Const KEY_TITLE_HEADER_LINK As String = "PDF Title Header Link"
    Private Const KEY_SUBJECT_HEADER_LINK As String = "PDF Subject Header Link"
    Private Const KEY_AUTHOR_HEADER_LINK As String = "PDF Author Header Link"
    Private Const KEY_KEYWORDS_HEADER_LINK As String = "PDF Keywords Header Link"

    ''' <summary>
    ''' Display texts for the combo lists. FillComboText finds a stored setting by exact
    ''' (case-insensitive) text, so changing one of these stops saved values from being selected.
    ''' </summary>
    Private Const cm_strBrazilianPortuguese As String = "Brazilian Portuguese"
    Private Const cm_strCatalan As String = "Catalan"
    Private Const cm_strDanish As String = "Danish"
    Private Const cm_strDutch As String = "Dutch"
    Private Const cm_strEnglishUk As String = "English (UK)"
    Private Const cm_strEnglishUs As String = "English (US)"
    Private Const cm_strFinnish As String = "Finnish"
    Private Const cm_strFormattedTextAndGraphics As String = "Formatted Text & Graphics"
    Private Const cm_strFrench As String = "French"
    Private Const cm_strGerman As String = "German"
    Private Const cm_strImageOnly As String = "Image Only"
    Private Const cm_strItalian As String = "Italian"
    Private Const cm_strNorwegian As String = "Norwegian"
    Private Const cm_strNynorsk As String = "Nynorsk"
    Private Const cm_strPortuguese As String = "Portuguese"
    Private Const cm_strSearchableImageCompact As String = "Searchable Image (Compact)"
    Private Const cm_strSearchableImageExact As String = "Searchable Image (Exact)"
    Private Const cm_strSpanish As String = "Spanish"
    Private Const cm_strSwedish As String = "Swedish"
    Private Const cm_strSwissGerman As String = "Swiss German"

#End Region
#Region "Public_Methods"
    ''' <summary>
    ''' Order matters: the combo lists and the grid's data source must exist before Refresh_Renamed,
    ''' which looks items up by text and casts the grid's DataSource to List(Of Link).
    ''' </summary>
    Public Sub New(ByRef setupData As Galtarix.ReleaseLib.ReleaseSetupData)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Set the correct version.
        m_oPdfFront.AdobeVersion = CStr(3)

        'Create instance of capture notifier objec
        m_Notifier = New Galtarix.Notifier.Interop.CaptureNotifier

        InternationalizeUI()

        ' Insert a DataGridViewIndexValueColumn as the second column of the DataGridView
        docInfoDataGridView.Columns.Insert(1, New DataGridViewIndexValueColumn())
        docInfoDataGridView.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        docInfoDataGridView.Columns(1).DataPropertyName = "Source"

        ' One Link per document-info field, in the order fixed by the PDF_*_IDX constants.
        Dim source As New List(Of Link)
        source.Add(New Link(My.Resources.strTitle))
        source.Add(New Link(My.Resources.strSubject))
        source.Add(New Link(My.Resources.strAuthor))
        source.Add(New Link(My.Resources.strKeywords))

        ' With auto-generation off only the designer columns and the inserted column appear, not
        ' every public property of Link.
        docInfoDataGridView.AutoGenerateColumns = False
        docInfoDataGridView.DataSource = source

        ' Ready to go.
        Me.Enabled = True

        m_oPdfFront.AdobeVersion = CStr(3)

        ' Fills the settings object from the stored properties and links; Refresh_Renamed then
        ' shows the result.
        m_oPdfFront.SetupLoad(setupData.CustomProperties, setupData.Links, Nothing)

        Refresh_Renamed()

        m_setupData = setupData
        docInfoDataGridView.SetupData = setupData
    End Sub
    ''' <summary>
    ''' Adds fixed English texts, each with a number as item data. The display order differs from
    ''' those numbers: English (US) carries 5 but sits at position 3, after Brazilian Portuguese,
    ''' Catalan and Danish, which is why index 3 is used as the language default.
    ''' </summary>
    Private Sub InternationalizeUI()

        cmbPageContent.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strFormattedTextAndGraphics, 1))
        cmbPageContent.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strSearchableImageCompact, 3))
        cmbPageContent.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strSearchableImageExact, 2))
        cmbPageContent.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strImageOnly, 4))

        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strBrazilianPortuguese, 1))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strCatalan, 2))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strDanish, 3))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strEnglishUs, 5))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strEnglishUk, 6))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strDutch, 4))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strFrench, 7))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strGerman, 8))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strItalian, 9))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strSpanish, 10))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strSwedish, 11))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strFinnish, 12))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strNorwegian, 13))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strNynorsk, 14))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strPortuguese, 15))
        cmbLanguage.Items.Add(New Microsoft.VisualBasic.Compatibility.VB6.ListBoxItem(cm_strSwissGerman, 16))

        ' Page content starts on Formatted Text & Graphics; dictionary and workflow stay
        ' unselected until the notifier fills them.
        cmbPageContent.SelectedIndex = 0
        cmbLanguage.SelectedIndex = 3
        cmbDictionary.SelectedIndex = -1
        cmbWorkflow.SelectedIndex = -1

    End Sub
    ''' <summary>
    ''' Copies every setting from the settings object into the controls, then refills the dictionary
    ''' and workflow lists from the hub. Used by the constructor and by RestoreDefaults.
    ''' </summary>
    Private Sub Refresh_Renamed()

        Dim dataGridSource As List(Of Link)
        Dim strWorkflows As String = String.Empty

        ' A value not in the list falls back to the first item (see FillComboText).
        FillComboText(cmbPageContent, m_oPdfFront.PageContent)

        FillComboText(cmbLanguage, m_oPdfFront.Languages)
        ' With no stored language the fallback would pick Brazilian Portuguese at index 0, so
        ' English (US) at index 3 is forced instead.
        If Len(m_oPdfFront.Languages) = 0 Then
            cmbLanguage.SelectedIndex = 3
        End If

        ' NumericUpDown.Value throws ArgumentOutOfRangeException if the stored threshold lies
        ' outside the control's Minimum and Maximum.
        confidenceThresholdUpDown.Value = m_oPdfFront.ConfidenceThreshold
        chkLowOcrConfidence.Checked = m_oPdfFront.LowOCRConfidence
        chkLowFontConfidence.Checked = m_oPdfFront.LowFontConfidence
        chkMixedAlphaNumeric.Checked = m_oPdfFront.MixedAlphaNumeric
        chkWordNotInDictionary.Checked = m_oPdfFront.WordNotInDictionary
        chkNumericOnly.Checked = m_oPdfFront.NumericOnly
        chkCreateThumbnails.Checked = m_oPdfFront.CreateThumbnails
        chkEmbedFonts.Checked = m_oPdfFront.EmbedFonts
        chkEnableLinks.Checked = m_oPdfFront.EnableLinks
        chkEnableStructure.Checked = m_oPdfFront.EnableStructure
        chkAutoPageRotation.Checked = m_oPdfFront.AutoPageRotate
        txtWorkgroupHub.Text = m_oPdfFront.WorkgroupHub
        txtWatchedFolder.Text = m_oPdfFront.WatchedFolder
        m_ImageFormatType = m_oPdfFront.InputImageType
        chkDeleteOnHung.Checked = m_oPdfFront.DeleteHungDoc
        chkWaitForStatus.Checked = m_oPdfFront.WaitForPDFStatus


        m_strPDFOutputFolder = m_oPdfFront.OutputFolder
        m_strPDFOutputMachine = m_oPdfFront.OutputMachine

        'set user interface select dictionaries
        Status = m_Notifier.NotifierInitialize(m_oPdfFront.WorkgroupHub)
        ' We've succeeded, call update the UI.
        Select Case Status
            ' Lists are enumerated only when initialization returns 1; otherwise both combos keep
            ' their current contents.
            Case 1

                ' The string is filled through its argument with a pipe-separated list, which
                ' FillComboBox then parses.
                Status = m_Notifier.EnumerateDictionaries(strWorkflows)
                If Status = 1 Then
                    FillComboBox(cmbDictionary, strWorkflows)
                    ' The list must be filled before the stored name can be selected in it.
                    FillComboText(cmbDictionary, m_oPdfFront.Dictionary)
                End If

                Status = m_Notifier.EnumerateWorkflows(strWorkflows)
                If Status = 1 Then
                    FillComboBox(cmbWorkflow, strWorkflows)
                    FillComboText(cmbWorkflow, m_oPdfFront.Workflow)
                End If

        End Select

        ' Same list object that was bound in the constructor, so setting the items' properties
        ' changes the rows the grid shows.
        dataGridSource = docInfoDataGridView.DataSource
        dataGridSource.Item(PDF_TITLE_IDX).Source = m_oPdfFront.TitleHeaderLink.Source
        dataGridSource.Item(PDF_TITLE_IDX).SourceType = m_oPdfFront.TitleHeaderLink.SourceType

        dataGridSource.Item(PDF_SUBJECT_IDX).Source = m_oPdfFront.SubjectHeaderLink.Source
        dataGridSource.Item(PDF_SUBJECT_IDX).SourceType = m_oPdfFront.SubjectHeaderLink.SourceType

        dataGridSource.Item(PDF_AUTHOR_IDX).Source = m_oPdfFront.AuthorHeaderLink.Source
        dataGridSource.Item(PDF_AUTHOR_IDX).SourceType = m_oPdfFront.AuthorHeaderLink.SourceType

        dataGridSource.Item(PDF_KEYWORDS_IDX).Source = m_oPdfFront.KeywordsHeaderLink.Source
        dataGridSource.Item(PDF_KEYWORDS_IDX).SourceType = m_oPdfFront.KeywordsHeaderLink.SourceType

        ' Releases the notifier after each refresh; it is initialized again only when the hub text
        ' changes or on the next refresh.
        Status = m_Notifier.NotifierUninitialize()
    End Sub
    ''' <summary>
    ''' FindStringExact returns -1 when no item matches. Example: searching "Klingon" in the
    ''' language list gives -1 and then index 0. An empty combo keeps -1.
    ''' </summary>
    Private Sub FillComboText(ByRef cmb As System.Windows.Forms.ComboBox, ByRef strdata As String)
        cmb.SelectedIndex = cmb.FindStringExact(strdata)
        'if we could not find the passed in item, default to the first item
        If -1 = cmb.SelectedIndex And cmb.Items.Count > 0 Then
            cmb.SelectedIndex = 0
        End If
    End Sub
    Public Property PDFInputImageType() As Galtarix.CapLib4.Interop.CAP_IMAGE_FORMAT
        Get
            Return m_ImageFormatType
        End Get
        Set(ByVal Value As Galtarix.CapLib4.Interop.CAP_IMAGE_FORMAT)
            m_ImageFormatType = Value
        End Set
    End Property
    ''' <summary>
    ''' Replaces the combo's items with one item per pipe-separated entry, or with a single
    ''' placeholder message when the list is empty.
    ''' </summary>
    Private Sub FillComboBox(ByRef cmb As System.Windows.Forms.ComboBox, ByVal strlist As String)

        'Remove items in the combo box
        cmb.Items.Clear()

        ' An empty list means nothing came back from the hub, so the placeholder text is shown and
        ' selected.
        If (Len(strlist) = 0) Then
            cmb.Items.Add(My.Resources.strWorkgroupHubMissing)
            cmb.SelectedIndex = 0
            Exit Sub
        End If

        'remove surrounding white space and file extensions
        strlist = System.Text.RegularExpressions.Regex.Replace(strlist, "^\s*|\s*$|(?<=\|)\s*|\s*(?=\|)|\.[^\|\.]+$|\.[^\|\.]+(?=\|)", "")
        'split the list
        Dim strarray() As String = System.Text.RegularExpressions.Regex.Split(strlist, "\|")
        'this is the old way if I have problems
        strarray = Split(strlist, "|")

        'Fill combobox
        Dim item As String
        ' Example: " a.dic | b.x.dic " becomes "a|b.x", so the items are "a" and "b.x"; only the
        ' last extension of each entry is removed. Adjacent pipes give empty items.
        For Each item In strarray
            cmb.Items.Add(item)
        Next

        'set first selected item
        If cmb.Items.Count > 0 Then
            cmb.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Pushes the page content into the settings object as soon as it changes, not only in
    ''' Validate. During InternationalizeUI this also fires, before SetupLoad overwrites the value.
    ''' </summary>
    Private Sub cmbPageContent_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbPageContent.SelectedIndexChanged
        If cmbPageContent.Text <> m_oPdfFront.PageContent Then
            m_oPdfFront.PageContent = cmbPageContent.Text
            Me.Enabled = True
        End If

        ' Image Only picks the workflow with that name; if the hub has none, FillComboText falls
        ' back to the first workflow.
        If cmbPageContent.Text = cm_strImageOnly Then
            FillComboText(cmbWorkflow, CType("PDF Image Only", String))
        End If
    End Sub

    ''' <summary>
    ''' A browse that returns an empty path leaves the text unchanged. A new path raises
    ''' TextChanged, which re-enumerates the hub.
    ''' </summary>
    Private Sub cmdBrowseHub_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowseHub.Click
        Dim oBrowse As New Galtarix.CapLib4.Interop.clsCAPBrowse
        Using New ComDisposer(oBrowse) 'automatically cleaned up
            oBrowse.Owner = CInt(cmdBrowseHub.Handle.ToInt32())
            oBrowse.EditBox = True
            oBrowse.Title = My.Resources.strLocationOfAcrobatHub
            oBrowse.Browse()

            If Len(oBrowse.Path) > 0 Then
                txtWorkgroupHub.Text = oBrowse.Path
            End If
            txtWorkgroupHub.Focus()
        End Using
    End Sub
    Private Sub cmdBrowseWatch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowseWatch.Click
        Dim oBrowse As New Galtarix.CapLib4.Interop.clsCAPBrowse
        Using New ComDisposer(oBrowse) 'automatically cleaned up
            oBrowse.Owner = CInt(cmdBrowseWatch.Handle.ToInt32())
            oBrowse.EditBox = True
            oBrowse.Title = My.Resources.strLocationOfAcrobatFolder
            oBrowse.Browse()

            If Len(oBrowse.Path) > 0 Then
                txtWatchedFolder.Text = oBrowse.Path
            End If
            txtWatchedFolder.Focus()
        End Using
    End Sub
    ''' <summary>
    ''' Runs on every text change, including each keystroke, so it re-enumerates only when the text
    ''' differs from the stored hub.
    ''' </summary>
    Private Sub txtWorkgroupHub_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtWorkgroupHub.TextChanged
        Dim strWorkflows As String = String.Empty

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Try
            If txtWorkgroupHub.Text <> m_oPdfFront.WorkgroupHub Then

                'KCP-2789 assign the new workgroup hub before doing the enumerations

                m_oPdfFront.WorkgroupHub = txtWorkgroupHub.Text

                ' Processes pending messages so the wait cursor and typed text can repaint before
                ' the notifier calls block.
                System.Windows.Forms.Application.DoEvents()

                Status = m_Notifier.NotifierInitialize(Trim(txtWorkgroupHub.Text))
                ' On failure both combos keep their previous lists. The hub text has already been
                ' stored, and Finally still restores the cursor.
                If Status <> 1 Then
                    Exit Sub
                End If

                Status = m_Notifier.EnumerateDictionaries(strWorkflows)
                If Status = 1 Then
                    FillComboBox(cmbDictionary, strWorkflows)
                End If

                ' Cleared so the dictionary list is not passed back in as input to the workflow
                ' call.
                strWorkflows = Nothing
                Status = m_Notifier.EnumerateWorkflows(strWorkflows)
                If Status = 1 Then
                    FillComboBox(cmbWorkflow, strWorkflows)
                End If
            End If

            Status = m_Notifier.NotifierUninitialize()

        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Reads and writes the check box directly, unlike PDFInputImageType, which goes through a
    ''' field.
    ''' </summary>
    Public Property PDFDeleteHungDoc() As Boolean
        Get
            PDFDeleteHungDoc = chkDeleteOnHung.Checked
        End Get
        Set(ByVal Value As Boolean)
            chkDeleteOnHung.Checked = Value
        End Set
    End Property
    Public Property PDFWaitForStatus() As Boolean
        Get
            PDFWaitForStatus = chkWaitForStatus.Checked
        End Get
        Set(ByVal Value As Boolean)
            chkWaitForStatus.Checked = Value
        End Set
    End Property
    ''' <summary>
    ''' Valid only after a failed Validate. It also throws after a successful Validate or before any
    ''' call, because the control is then Nothing.
    ''' </summary>
    Public Sub SetValidateFocus()
        If m_oValidateErrorControl IsNot Nothing Then
            m_oValidateErrorControl.Focus()
        Else
            Throw New InvalidOperationException("SetValidationFocus can't be called unless Validate() fails first")
        End If
    End Sub

    Public ReadOnly Property ValidateError() As String
        Get
            Return m_strValidateError
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 on success or the failing error number. Any error raised by a property setter or
    ''' by SetupValidate jumps to ErrHandler and skips the remaining assignments. Example: if the
    ''' PageContent setter raises -2147220979, the text is kept, cmbPageContent becomes the focus
    ''' target and that number is returned.
    ''' </summary>
    Public Function Validate() As Integer
        On Error GoTo ErrHandler
        m_oPdfFront.PageContent = cmbPageContent.Text ' clsCAPPdfFront handles errors if the items were invalid.
        m_oPdfFront.Languages = cmbLanguage.Text ' clsCAPPdfFront handles errors if the items were invalid.

        m_oPdfFront.Dictionary = cmbDictionary.Text
        m_oPdfFront.Workflow = cmbWorkflow.Text
        ' CShort rounds the Decimal value to a whole number; an overflow raises an error that
        ' reaches ErrHandler.
        m_oPdfFront.ConfidenceThreshold = CShort(confidenceThresholdUpDown.Value)
        m_oPdfFront.LowOCRConfidence = chkLowOcrConfidence.Checked
        m_oPdfFront.WordNotInDictionary = chkWordNotInDictionary.Checked
        m_oPdfFront.MixedAlphaNumeric = chkMixedAlphaNumeric.Checked
        m_oPdfFront.LowFontConfidence = chkLowFontConfidence.Checked
        m_oPdfFront.NumericOnly = chkNumericOnly.Checked
        m_oPdfFront.CreateThumbnails = chkCreateThumbnails.Checked
        m_oPdfFront.EmbedFonts = chkEmbedFonts.Checked
        m_oPdfFront.EnableLinks = chkEnableLinks.Checked
        m_oPdfFront.EnableStructure = chkEnableStructure.Checked
        m_oPdfFront.AutoPageRotate = chkAutoPageRotation.Checked

        m_oPdfFront.WorkgroupHub = txtWorkgroupHub.Text
        m_oPdfFront.WatchedFolder = txtWatchedFolder.Text
        ' Taken from the fields, so a value set through PDFOutputFolder is what gets stored.
        m_oPdfFront.OutputFolder = m_strPDFOutputFolder
        m_oPdfFront.OutputMachine = m_strPDFOutputMachine
        m_oPdfFront.WaitForPDFStatus = chkWaitForStatus.Checked
        m_oPdfFront.DeleteHungDoc = chkDeleteOnHung.Checked
        m_oPdfFront.InputImageType = m_ImageFormatType

        Dim dataGridSource As List(Of Link)
        dataGridSource = docInfoDataGridView.DataSource

        ' Each header link gets its source and type from its grid row plus a fixed destination
        ' key.
        m_oPdfFront.AuthorHeaderLink.SourceType = dataGridSource.Item(PDF_AUTHOR_IDX).SourceType
        m_oPdfFront.AuthorHeaderLink.Source = dataGridSource.Item(PDF_AUTHOR_IDX).Source
        m_oPdfFront.AuthorHeaderLink.Destination = KEY_AUTHOR_HEADER_LINK

        m_oPdfFront.TitleHeaderLink.SourceType = dataGridSource.Item(PDF_TITLE_IDX).SourceType
        m_oPdfFront.TitleHeaderLink.Source = dataGridSource.Item(PDF_TITLE_IDX).Source
        m_oPdfFront.TitleHeaderLink.Destination = KEY_TITLE_HEADER_LINK

        m_oPdfFront.SubjectHeaderLink.SourceType = dataGridSource.Item(PDF_SUBJECT_IDX).SourceType
        m_oPdfFront.SubjectHeaderLink.Source = dataGridSource.Item(PDF_SUBJECT_IDX).Source
        m_oPdfFront.SubjectHeaderLink.Destination = KEY_SUBJECT_HEADER_LINK

        m_oPdfFront.KeywordsHeaderLink.SourceType = dataGridSource.Item(PDF_KEYWORDS_IDX).SourceType
        m_oPdfFront.KeywordsHeaderLink.Source = dataGridSource.Item(PDF_KEYWORDS_IDX).Source
        m_oPdfFront.KeywordsHeaderLink.Destination = KEY_KEYWORDS_HEADER_LINK

        ' Runs after every setter so it checks the complete state.
        m_oPdfFront.SetupValidate()

        ' Clearing these on success means SetValidateFocus throws until the next failure.
        m_oValidateErrorControl = Nothing
        m_strValidateError = String.Empty

        Return 0

ErrHandler:
        ' Taken before the Select so the message pairs with the number being mapped.
        m_strValidateError = Err.Description

        Select Case Err.Number

            ' clsCAPPdfFront Errors
            Case -2147220979
                m_oValidateErrorControl = cmbPageContent

            Case -2147220991
                m_oValidateErrorControl = cmbLanguage

            Case -2147220978
                m_oValidateErrorControl = cmbDictionary

            Case -2147220989
                m_oValidateErrorControl = confidenceThresholdUpDown

            Case -2147220988
                m_oValidateErrorControl = docInfoDataGridView

            Case -2147220987
                m_oValidateErrorControl = docInfoDataGridView

            Case -2147220986
                m_oValidateErrorControl = docInfoDataGridView

            Case -2147220985
                m_oValidateErrorControl = docInfoDataGridView

            Case -2147220977
                m_oValidateErrorControl = chkLowOcrConfidence

            Case -2147220983
                m_oValidateErrorControl = chkWordNotInDictionary

            Case -2147220975
                m_oValidateErrorControl = chkMixedAlphaNumeric

            Case -2147220976
                m_oValidateErrorControl = chkLowFontConfidence

            Case -2147220974
                m_oValidateErrorControl = chkNumericOnly

            Case -2147220973
                m_oValidateErrorControl = chkCreateThumbnails

            Case -2147220972
                m_oValidateErrorControl = chkEmbedFonts

            Case -2147220971
                m_oValidateErrorControl = chkEnableLinks

            Case -2147220970
                m_oValidateErrorControl = chkEnableStructure

            Case -2147220969
                m_oValidateErrorControl = chkAutoPageRotation

            Case -2147220968
                m_oValidateErrorControl = txtWorkgroupHub

            Case -2147220967
                m_oValidateErrorControl = txtWatchedFolder

            Case -2147220964
                ' This is the new error message if the workflow IS assigned but submission is NOT.
                m_oValidateErrorControl = cmbWorkflow

            Case -2147220966
                m_oValidateErrorControl = cmbPageContent

            Case -2147220963
                ' This is the old error message if the workflow is NOT assigned but submission IS
                m_oValidateErrorControl = cmbWorkflow

            Case -2147220962
                m_oValidateErrorControl = cmbPageContent

            ' An error number not listed here is not a known field error, so no focus target is
            ' kept.
            Case Else
                m_oValidateErrorControl = Nothing
                Throw New InvalidOperationException("Unexpected error from clsCAPPdfFront")
        End Select

        ' Err still holds the failing error, so the number returned here matches ValidateError.
        Return Err.Number
    End Function
    ''' <summary>
    ''' When enabled is False, Validate is skipped, so control values reach the saved settings only
    ''' through the handlers that push them at once (page content and workgroup hub). When enabled,
    ''' a validation failure is re-raised with the same number and description before anything is
    ''' saved.
    ''' </summary>
    Public Sub Apply(ByRef rd As Galtarix.ReleaseLib.ReleaseSetupData, ByVal enabled As Boolean)
        Dim lValidateResult As Integer

        If enabled Then
            lValidateResult = Validate()
            If lValidateResult <> 0 Then
                Err.Raise(lValidateResult, "DorvolinPDFSetup.Apply", ValidateError)
            End If
        End If

        ' The enabled flag is stored even when validation was skipped.
        m_oPdfFront.Enabled = enabled

        m_oPdfFront.SetupSave(rd.CustomProperties, rd.Links)
    End Sub
    ''' <summary>
    ''' Resets the settings object and redisplays it; the resulting control changes set Dirty.
    ''' </summary>
    Public Sub RestoreDefaults()
        m_oPdfFront.RestoreDefaults()
        Refresh_Renamed()
    End Sub

    ''' <summary>
    ''' Only the folder is exposed; the output machine is kept solely through load and save.
    ''' </summary>
    Public Property PDFOutputFolder() As String
        Get
            PDFOutputFolder = m_strPDFOutputFolder
        End Get
        Set(ByVal Value As String)
            m_strPDFOutputFolder = Value
        End Set
    End Property
    Public Property Dirty() As Boolean
        Get
            Dirty = m_fDirty
        End Get
        Set(ByVal Value As Boolean)
            m_fDirty = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Delete-on-hung can be changed only while waiting for status is checked; Checked itself is
    ''' not cleared.
    ''' </summary>
    Private Sub chkWaitForStatus_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkWaitForStatus.CheckStateChanged
        chkDeleteOnHung.Enabled = chkWaitForStatus.Checked
        Dirty = True
    End Sub
    Private Sub chkDeleteOnHung_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDeleteOnHung.CheckStateChanged
        Dirty = True
    End Sub
    Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
        ShowHelp()
    End Sub
    ''' <summary>
    ''' The base call runs first so any subscribed HelpRequested handler can mark the event handled;
    ''' help opens only when none did.
    ''' </summary>
    Protected Overrides Sub OnHelpRequested(ByVal hevent As HelpEventArgs)
        MyBase.OnHelpRequested(hevent)
        If Not hevent.Handled Then
            ShowHelp()
            hevent.Handled = True
        End If
    End Sub
    Private Sub ShowHelp()
        Help.Show(156179)
    End Sub

    ''' <summary>
    ''' Shared by all check boxes; chkDeleteOnHung and chkWaitForStatus also set Dirty from their
    ''' CheckStateChanged handlers.
    ''' </summary>
    Private Sub CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDeleteOnHung.CheckedChanged, _
        chkWaitForStatus.CheckedChanged, chkCreateThumbnails.CheckedChanged, _
        chkEmbedFonts.CheckedChanged, chkEnableLinks.CheckedChanged, chkEnableStructure.CheckedChanged, _
        chkAutoPageRotation.CheckedChanged, chkLowOcrConfidence.CheckedChanged, _
        chkNumericOnly.CheckedChanged, chkWordNotInDictionary.CheckedChanged, chkMixedAlphaNumeric.CheckedChanged, chkLowFontConfidence.CheckedChanged

        Dirty = True
    End Sub
    Private Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPageContent.SelectedIndexChanged, cmbWorkflow.SelectedIndexChanged, cmbLanguage.SelectedIndexChanged, cmbDictionary.SelectedIndexChanged
        Dirty = True
    End Sub

    Private Sub confidenceThresholdUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles confidenceThresholdUpDown.ValueChanged
        Dirty = True
    End Sub

    Private Sub Control_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWatchedFolder.TextChanged, txtWorkgroupHub.TextChanged
        Dirty = True
    End Sub
    ''' <summary>
    ''' Runs on both show and hide. It puts focus on the hub box and clears the grid's default
    ''' selection, so no row looks selected until the grid is entered.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
        txtWorkgroupHub.Focus()
        docInfoDataGridView.ClearSelection()
    End Sub
    Private Sub cmbLanguage_Enter(sender As Object, e As EventArgs) Handles cmbLanguage.Enter
        m_docInfoSelectedIndex = 0
    End Sub

    ''' <summary>
    ''' RowCount - 1 is the keywords row, the last of the four.
    ''' </summary>
    Private Sub cmbDictionary_Enter(sender As Object, e As EventArgs) Handles cmbDictionary.Enter
        m_docInfoSelectedIndex = docInfoDataGridView.RowCount - 1
    End Sub
    Private Sub docInfoDataGridView_Enter(sender As Object, e As EventArgs) Handles docInfoDataGridView.Enter
        ' The indexer takes column then row, so this is the value column of the chosen row.
        docInfoDataGridView.CurrentCell = docInfoDataGridView(1, m_docInfoSelectedIndex)
        docInfoDataGridView.CurrentCell.Selected = True
    End Sub

    ''' <summary>
    ''' Clears the highlight so no row looks selected while another control has focus.
    ''' </summary>
    Private Sub docInfoDataGridView_Leave(sender As Object, e As EventArgs) Handles docInfoDataGridView.Leave
        docInfoDataGridView.ClearSelection()
    End Sub
    Private Sub docInfoDataGridView_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles docInfoDataGridView.CellClick
        If e.ColumnIndex = 0 Then   ' shift focus to the next column on Key press instead of showing ComboBox
            ' SendKeys sends the Tab to the active control, moving from the label cell to the
            ' value cell of the same row.
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub
End Class
