<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmAdobeAcrobatSetup
#Region "Windows Form Designer generated code "
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
            If m_Notifier IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(m_Notifier) Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(m_Notifier)
            End If
            If m_oPdfFront IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(m_oPdfFront) Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(m_oPdfFront)
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAdobeAcrobatSetup))
        Dim dc1 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim dc2 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim dc3 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim fraOutputFormatType As System.Windows.Forms.GroupBox
        Dim fraAdvanced As System.Windows.Forms.GroupBox
        Dim fraWorkflows As System.Windows.Forms.GroupBox
        Dim fraWatchedFolder As System.Windows.Forms.GroupBox
        Dim fraLocationOfWorkgroupHub As System.Windows.Forms.GroupBox
        Dim fraLanguage As System.Windows.Forms.GroupBox
        Dim fraSuspectRegions As System.Windows.Forms.GroupBox
        Dim fraPDFSettings As System.Windows.Forms.GroupBox
        Dim fraPDFHeaderlinks As System.Windows.Forms.GroupBox
        Dim fraDictionaries As System.Windows.Forms.GroupBox
        Me.cmbPageContent = New System.Windows.Forms.ComboBox()
        Me.chkCreateThumbnails = New System.Windows.Forms.CheckBox()
        Me.chkEmbedFonts = New System.Windows.Forms.CheckBox()
        Me.chkEnableLinks = New System.Windows.Forms.CheckBox()
        Me.chkEnableStructure = New System.Windows.Forms.CheckBox()
        Me.chkAutoPageRotation = New System.Windows.Forms.CheckBox()
        Me.cmbWorkflow = New System.Windows.Forms.ComboBox()
        Me.cmdBrowseWatch = New System.Windows.Forms.Button()
        Me.txtWatchedFolder = New System.Windows.Forms.TextBox()
        Me.txtWorkgroupHub = New System.Windows.Forms.TextBox()
        Me.cmdBrowseHub = New System.Windows.Forms.Button()
        Me.cmbLanguage = New System.Windows.Forms.ComboBox()
        Me.tlpOcrConfidence = New System.Windows.Forms.TableLayoutPanel()
        Me.confidenceThresholdUpDown = New System.Windows.Forms.NumericUpDown()
        Me.lblConfidenceThresholdUnit = New System.Windows.Forms.Label()
        Me.chkLowOcrConfidence = New System.Windows.Forms.CheckBox()
        Me.chkNumericOnly = New System.Windows.Forms.CheckBox()
        Me.chkWordNotInDictionary = New System.Windows.Forms.CheckBox()
        Me.chkMixedAlphaNumeric = New System.Windows.Forms.CheckBox()
        Me.chkLowFontConfidence = New System.Windows.Forms.CheckBox()
        Me.cmbDictionary = New System.Windows.Forms.ComboBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.frmAdvancedPDFSettings = New System.Windows.Forms.GroupBox()
        Me.chkDeleteOnHung = New System.Windows.Forms.CheckBox()
        Me.chkWaitForStatus = New System.Windows.Forms.CheckBox()
        Me.docInfoDataGridView = New Galtarix.CapPdf.IndexValueDataGridView()
        Me.Destination = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SourceType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        fraOutputFormatType = New System.Windows.Forms.GroupBox()
        fraAdvanced = New System.Windows.Forms.GroupBox()
        fraWorkflows = New System.Windows.Forms.GroupBox()
        fraWatchedFolder = New System.Windows.Forms.GroupBox()
        fraLocationOfWorkgroupHub = New System.Windows.Forms.GroupBox()
        fraLanguage = New System.Windows.Forms.GroupBox()
        fraSuspectRegions = New System.Windows.Forms.GroupBox()
        fraPDFSettings = New System.Windows.Forms.GroupBox()
        fraPDFHeaderlinks = New System.Windows.Forms.GroupBox()
        fraDictionaries = New System.Windows.Forms.GroupBox()
        fraOutputFormatType.SuspendLayout
        fraAdvanced.SuspendLayout
        fraWorkflows.SuspendLayout
        fraWatchedFolder.SuspendLayout
        fraLocationOfWorkgroupHub.SuspendLayout
        fraLanguage.SuspendLayout
        fraSuspectRegions.SuspendLayout
        Me.tlpOcrConfidence.SuspendLayout
        CType(Me.confidenceThresholdUpDown,System.ComponentModel.ISupportInitialize).BeginInit
        fraPDFSettings.SuspendLayout
        fraPDFHeaderlinks.SuspendLayout
        fraDictionaries.SuspendLayout
        Me.frmAdvancedPDFSettings.SuspendLayout
        CType(Me.docInfoDataGridView,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'cmbPageContent
        '
        Me.cmbPageContent.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbPageContent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbPageContent, "cmbPageContent")
        Me.cmbPageContent.Name = "cmbPageContent"
        '
        'chkCreateThumbnails
        '
        resources.ApplyResources(Me.chkCreateThumbnails, "chkCreateThumbnails")
        Me.chkCreateThumbnails.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkCreateThumbnails.Name = "chkCreateThumbnails"
        Me.chkCreateThumbnails.Tag = "Image Only"
        Me.chkCreateThumbnails.UseVisualStyleBackColor = true
        '
        'chkEmbedFonts
        '
        resources.ApplyResources(Me.chkEmbedFonts, "chkEmbedFonts")
        Me.chkEmbedFonts.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkEmbedFonts.Name = "chkEmbedFonts"
        Me.chkEmbedFonts.Tag = "Image Only"
        Me.chkEmbedFonts.UseVisualStyleBackColor = true
        '
        'chkEnableLinks
        '
        resources.ApplyResources(Me.chkEnableLinks, "chkEnableLinks")
        Me.chkEnableLinks.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkEnableLinks.Name = "chkEnableLinks"
        Me.chkEnableLinks.Tag = "Image Only"
        Me.chkEnableLinks.UseVisualStyleBackColor = true
        '
        'chkEnableStructure
        '
        resources.ApplyResources(Me.chkEnableStructure, "chkEnableStructure")
        Me.chkEnableStructure.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkEnableStructure.Name = "chkEnableStructure"
        Me.chkEnableStructure.Tag = "Image Only"
        Me.chkEnableStructure.UseVisualStyleBackColor = true
        '
        'chkAutoPageRotation
        '
        resources.ApplyResources(Me.chkAutoPageRotation, "chkAutoPageRotation")
        Me.chkAutoPageRotation.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAutoPageRotation.Name = "chkAutoPageRotation"
        Me.chkAutoPageRotation.Tag = "Image Only"
        Me.chkAutoPageRotation.UseVisualStyleBackColor = true
        '
        'cmbWorkflow
        '
        Me.cmbWorkflow.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbWorkflow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbWorkflow, "cmbWorkflow")
        Me.cmbWorkflow.Name = "cmbWorkflow"
        Me.cmbWorkflow.Sorted = true
        '
        'cmdBrowseWatch
        '
        Me.cmdBrowseWatch.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBrowseWatch.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdBrowseWatch, "cmdBrowseWatch")
        Me.cmdBrowseWatch.Name = "cmdBrowseWatch"
        Me.cmdBrowseWatch.UseVisualStyleBackColor = true
        '
        'txtWatchedFolder
        '
        Me.txtWatchedFolder.AcceptsReturn = true
        Me.txtWatchedFolder.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtWatchedFolder.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.txtWatchedFolder, "txtWatchedFolder")
        Me.txtWatchedFolder.Name = "txtWatchedFolder"
        Me.txtWatchedFolder.ReadOnly = true
        '
        'txtWorkgroupHub
        '
        Me.txtWorkgroupHub.AcceptsReturn = true
        Me.txtWorkgroupHub.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtWorkgroupHub.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.txtWorkgroupHub, "txtWorkgroupHub")
        Me.txtWorkgroupHub.Name = "txtWorkgroupHub"
        Me.txtWorkgroupHub.ReadOnly = true
        '
        'cmdBrowseHub
        '
        Me.cmdBrowseHub.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBrowseHub.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdBrowseHub, "cmdBrowseHub")
        Me.cmdBrowseHub.Name = "cmdBrowseHub"
        Me.cmdBrowseHub.UseVisualStyleBackColor = true
        '
        'cmbLanguage
        '
        Me.cmbLanguage.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbLanguage, "cmbLanguage")
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.Tag = "Image Only"
        '
        'tlpOcrConfidence
        '
        resources.ApplyResources(Me.tlpOcrConfidence, "tlpOcrConfidence")
        Me.tlpOcrConfidence.Controls.Add(Me.confidenceThresholdUpDown, 1, 0)
        Me.tlpOcrConfidence.Controls.Add(Me.lblConfidenceThresholdUnit, 2, 0)
        Me.tlpOcrConfidence.Controls.Add(Me.chkLowOcrConfidence, 0, 0)
        Me.tlpOcrConfidence.Name = "tlpOcrConfidence"
        '
        'confidenceThresholdUpDown
        '
        resources.ApplyResources(Me.confidenceThresholdUpDown, "confidenceThresholdUpDown")
        Me.confidenceThresholdUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.confidenceThresholdUpDown.Name = "confidenceThresholdUpDown"
        Me.confidenceThresholdUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblConfidenceThresholdUnit
        '
        resources.ApplyResources(Me.lblConfidenceThresholdUnit, "lblConfidenceThresholdUnit")
        Me.lblConfidenceThresholdUnit.BackColor = System.Drawing.SystemColors.Control
        Me.lblConfidenceThresholdUnit.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblConfidenceThresholdUnit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblConfidenceThresholdUnit.Name = "lblConfidenceThresholdUnit"
        '
        'chkLowOcrConfidence
        '
        Me.chkLowOcrConfidence.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.chkLowOcrConfidence, "chkLowOcrConfidence")
        Me.chkLowOcrConfidence.Name = "chkLowOcrConfidence"
        Me.chkLowOcrConfidence.Tag = "Image Only"
        Me.chkLowOcrConfidence.UseVisualStyleBackColor = true
        '
        'chkNumericOnly
        '
        resources.ApplyResources(Me.chkNumericOnly, "chkNumericOnly")
        Me.chkNumericOnly.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkNumericOnly.Name = "chkNumericOnly"
        Me.chkNumericOnly.Tag = "Image Only"
        Me.chkNumericOnly.UseVisualStyleBackColor = true
        '
        'chkWordNotInDictionary
        '
        resources.ApplyResources(Me.chkWordNotInDictionary, "chkWordNotInDictionary")
        Me.chkWordNotInDictionary.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkWordNotInDictionary.Name = "chkWordNotInDictionary"
        Me.chkWordNotInDictionary.Tag = "Image Only"
        Me.chkWordNotInDictionary.UseVisualStyleBackColor = true
        '
        'chkMixedAlphaNumeric
        '
        resources.ApplyResources(Me.chkMixedAlphaNumeric, "chkMixedAlphaNumeric")
        Me.chkMixedAlphaNumeric.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkMixedAlphaNumeric.Name = "chkMixedAlphaNumeric"
        Me.chkMixedAlphaNumeric.Tag = "Image Only"
        Me.chkMixedAlphaNumeric.UseVisualStyleBackColor = true
        '
        'chkLowFontConfidence
        '
        resources.ApplyResources(Me.chkLowFontConfidence, "chkLowFontConfidence")
        Me.chkLowFontConfidence.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkLowFontConfidence.Name = "chkLowFontConfidence"
        Me.chkLowFontConfidence.Tag = "Image Only"
        Me.chkLowFontConfidence.UseVisualStyleBackColor = true
        '
        'cmbDictionary
        '
        Me.cmbDictionary.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbDictionary.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbDictionary, "cmbDictionary")
        Me.cmbDictionary.Name = "cmbDictionary"
        Me.cmbDictionary.Tag = "Image Only"
        '
        'cmdOK
        '
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = true
        '
        'cmdHelp
        '
        Me.cmdHelp.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdHelp, "cmdHelp")
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.UseVisualStyleBackColor = true
        '
        'frmAdvancedPDFSettings
        '
        Me.frmAdvancedPDFSettings.Controls.Add(Me.chkDeleteOnHung)
        Me.frmAdvancedPDFSettings.Controls.Add(Me.chkWaitForStatus)
        resources.ApplyResources(Me.frmAdvancedPDFSettings, "frmAdvancedPDFSettings")
        Me.frmAdvancedPDFSettings.Name = "frmAdvancedPDFSettings"
        Me.frmAdvancedPDFSettings.TabStop = false
        '
        'chkDeleteOnHung
        '
        Me.chkDeleteOnHung.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.chkDeleteOnHung, "chkDeleteOnHung")
        Me.chkDeleteOnHung.Name = "chkDeleteOnHung"
        Me.chkDeleteOnHung.UseVisualStyleBackColor = true
        '
        'chkWaitForStatus
        '
        Me.chkWaitForStatus.Checked = true
        Me.chkWaitForStatus.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWaitForStatus.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.chkWaitForStatus, "chkWaitForStatus")
        Me.chkWaitForStatus.Name = "chkWaitForStatus"
        Me.chkWaitForStatus.UseVisualStyleBackColor = true
        '
        'docInfoDataGridView
        '
        Me.docInfoDataGridView.AllowUserToAddRows = false
        Me.docInfoDataGridView.AllowUserToDeleteRows = false
        Me.docInfoDataGridView.AllowUserToResizeColumns = false
        Me.docInfoDataGridView.AllowUserToResizeRows = false
        Me.docInfoDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.docInfoDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.docInfoDataGridView.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Sunken
        Me.docInfoDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.docInfoDataGridView.ColumnHeadersVisible = false
        Me.docInfoDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Destination, Me.SourceType})
        Me.docInfoDataGridView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        resources.ApplyResources(Me.docInfoDataGridView, "docInfoDataGridView")
        Me.docInfoDataGridView.MultiSelect = false
        Me.docInfoDataGridView.Name = "docInfoDataGridView"
        Me.docInfoDataGridView.RowHeadersVisible = false
        dc1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.docInfoDataGridView.RowsDefaultCellStyle = dc1
        Me.docInfoDataGridView.RowTemplate.Height = 18
        Me.docInfoDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.docInfoDataGridView.SetupData = Nothing
        '
        'Destination
        '
        Me.Destination.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.Destination.DataPropertyName = "Destination"
        dc2.BackColor = System.Drawing.SystemColors.Control
        dc2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Destination.DefaultCellStyle = dc2
        resources.ApplyResources(Me.Destination, "Destination")
        Me.Destination.Name = "Destination"
        Me.Destination.ReadOnly = true
        '
        'SourceType
        '
        Me.SourceType.DataPropertyName = "SourceType"
        resources.ApplyResources(Me.SourceType, "SourceType")
        Me.SourceType.Name = "SourceType"
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "Destination"
        dc3.BackColor = System.Drawing.SystemColors.Control
        dc3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = dc3
        resources.ApplyResources(Me.DataGridViewTextBoxColumn1, "DataGridViewTextBoxColumn1")
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = true
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "SourceType"
        resources.ApplyResources(Me.DataGridViewTextBoxColumn2, "DataGridViewTextBoxColumn2")
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'fraOutputFormatType
        '
        fraOutputFormatType.Controls.Add(Me.cmbPageContent)
        resources.ApplyResources(fraOutputFormatType, "fraOutputFormatType")
        fraOutputFormatType.Name = "fraOutputFormatType"
        fraOutputFormatType.TabStop = false
        '
        'fraAdvanced
        '
        fraAdvanced.Controls.Add(Me.chkCreateThumbnails)
        fraAdvanced.Controls.Add(Me.chkEmbedFonts)
        fraAdvanced.Controls.Add(Me.chkEnableLinks)
        fraAdvanced.Controls.Add(Me.chkEnableStructure)
        fraAdvanced.Controls.Add(Me.chkAutoPageRotation)
        resources.ApplyResources(fraAdvanced, "fraAdvanced")
        fraAdvanced.Name = "fraAdvanced"
        fraAdvanced.TabStop = false
        fraAdvanced.Tag = "Image Only"
        '
        'fraWorkflows
        '
        fraWorkflows.Controls.Add(Me.cmbWorkflow)
        resources.ApplyResources(fraWorkflows, "fraWorkflows")
        fraWorkflows.Name = "fraWorkflows"
        fraWorkflows.TabStop = false
        '
        'fraWatchedFolder
        '
        fraWatchedFolder.Controls.Add(Me.cmdBrowseWatch)
        fraWatchedFolder.Controls.Add(Me.txtWatchedFolder)
        resources.ApplyResources(fraWatchedFolder, "fraWatchedFolder")
        fraWatchedFolder.Name = "fraWatchedFolder"
        fraWatchedFolder.TabStop = false
        '
        'fraLocationOfWorkgroupHub
        '
        fraLocationOfWorkgroupHub.Controls.Add(Me.txtWorkgroupHub)
        fraLocationOfWorkgroupHub.Controls.Add(Me.cmdBrowseHub)
        resources.ApplyResources(fraLocationOfWorkgroupHub, "fraLocationOfWorkgroupHub")
        fraLocationOfWorkgroupHub.Name = "fraLocationOfWorkgroupHub"
        fraLocationOfWorkgroupHub.TabStop = false
        '
        'fraLanguage
        '
        fraLanguage.Controls.Add(Me.cmbLanguage)
        resources.ApplyResources(fraLanguage, "fraLanguage")
        fraLanguage.Name = "fraLanguage"
        fraLanguage.TabStop = false
        fraLanguage.Tag = "Image Only"
        '
        'fraSuspectRegions
        '
        fraSuspectRegions.Controls.Add(Me.tlpOcrConfidence)
        fraSuspectRegions.Controls.Add(Me.chkNumericOnly)
        fraSuspectRegions.Controls.Add(Me.chkWordNotInDictionary)
        fraSuspectRegions.Controls.Add(Me.chkMixedAlphaNumeric)
        fraSuspectRegions.Controls.Add(Me.chkLowFontConfidence)
        resources.ApplyResources(fraSuspectRegions, "fraSuspectRegions")
        fraSuspectRegions.Name = "fraSuspectRegions"
        fraSuspectRegions.TabStop = false
        fraSuspectRegions.Tag = "Image Only"
        '
        'fraPDFSettings
        '
        fraPDFSettings.Controls.Add(fraSuspectRegions)
        fraPDFSettings.Controls.Add(fraPDFHeaderlinks)
        fraPDFSettings.Controls.Add(fraOutputFormatType)
        fraPDFSettings.Controls.Add(fraDictionaries)
        fraPDFSettings.Controls.Add(fraLanguage)
        fraPDFSettings.Controls.Add(fraAdvanced)
        fraPDFSettings.Controls.Add(fraLocationOfWorkgroupHub)
        fraPDFSettings.Controls.Add(fraWatchedFolder)
        fraPDFSettings.Controls.Add(fraWorkflows)
        resources.ApplyResources(fraPDFSettings, "fraPDFSettings")
        fraPDFSettings.Name = "fraPDFSettings"
        fraPDFSettings.TabStop = false
        '
        'fraPDFHeaderlinks
        '
        fraPDFHeaderlinks.Controls.Add(Me.docInfoDataGridView)
        resources.ApplyResources(fraPDFHeaderlinks, "fraPDFHeaderlinks")
        fraPDFHeaderlinks.Name = "fraPDFHeaderlinks"
        fraPDFHeaderlinks.TabStop = false
        fraPDFHeaderlinks.Tag = "Image Only"
        '
        'fraDictionaries
        '
        fraDictionaries.Controls.Add(Me.cmbDictionary)
        resources.ApplyResources(fraDictionaries, "fraDictionaries")
        fraDictionaries.Name = "fraDictionaries"
        fraDictionaries.TabStop = false
        fraDictionaries.Tag = "Image Only"
        '
        'frmAdobeAcrobatSetup
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ControlBox = false
        Me.Controls.Add(fraPDFSettings)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.frmAdvancedPDFSettings)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = true
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmAdobeAcrobatSetup"
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        fraOutputFormatType.ResumeLayout(false)
        fraAdvanced.ResumeLayout(false)
        fraAdvanced.PerformLayout
        fraWorkflows.ResumeLayout(false)
        fraWatchedFolder.ResumeLayout(false)
        fraWatchedFolder.PerformLayout
        fraLocationOfWorkgroupHub.ResumeLayout(false)
        fraLocationOfWorkgroupHub.PerformLayout
        fraLanguage.ResumeLayout(false)
        fraSuspectRegions.ResumeLayout(false)
        fraSuspectRegions.PerformLayout
        Me.tlpOcrConfidence.ResumeLayout(false)
        Me.tlpOcrConfidence.PerformLayout
        CType(Me.confidenceThresholdUpDown,System.ComponentModel.ISupportInitialize).EndInit
        fraPDFSettings.ResumeLayout(false)
        fraPDFHeaderlinks.ResumeLayout(false)
        fraDictionaries.ResumeLayout(false)
        Me.frmAdvancedPDFSettings.ResumeLayout(false)
        CType(Me.docInfoDataGridView,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)

End Sub
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdHelp As System.Windows.Forms.Button
	Public WithEvents chkDeleteOnHung As System.Windows.Forms.CheckBox
	Public WithEvents chkWaitForStatus As System.Windows.Forms.CheckBox
	Public WithEvents frmAdvancedPDFSettings As System.Windows.Forms.GroupBox
	Friend WithEvents chkCreateThumbnails As System.Windows.Forms.CheckBox
	Friend WithEvents chkEmbedFonts As System.Windows.Forms.CheckBox
	Friend WithEvents cmbPageContent As System.Windows.Forms.ComboBox
	Friend WithEvents chkEnableLinks As System.Windows.Forms.CheckBox
	Friend WithEvents chkEnableStructure As System.Windows.Forms.CheckBox
	Friend WithEvents chkAutoPageRotation As System.Windows.Forms.CheckBox
	Friend WithEvents txtWorkgroupHub As System.Windows.Forms.TextBox
	Friend WithEvents cmbWorkflow As System.Windows.Forms.ComboBox
	Friend WithEvents cmdBrowseWatch As System.Windows.Forms.Button
	Friend WithEvents cmdBrowseHub As System.Windows.Forms.Button
	Friend WithEvents txtWatchedFolder As System.Windows.Forms.TextBox
	Friend WithEvents cmbLanguage As System.Windows.Forms.ComboBox
	Friend WithEvents confidenceThresholdUpDown As System.Windows.Forms.NumericUpDown
	Friend WithEvents chkLowOcrConfidence As System.Windows.Forms.CheckBox
	Friend WithEvents chkNumericOnly As System.Windows.Forms.CheckBox
	Friend WithEvents chkWordNotInDictionary As System.Windows.Forms.CheckBox
	Friend WithEvents chkMixedAlphaNumeric As System.Windows.Forms.CheckBox
	Friend WithEvents chkLowFontConfidence As System.Windows.Forms.CheckBox
	Friend WithEvents lblConfidenceThresholdUnit As System.Windows.Forms.Label
	Friend WithEvents docInfoDataGridView As Galtarix.CapPdf.IndexValueDataGridView
	Friend WithEvents cmbDictionary As System.Windows.Forms.ComboBox
	Friend WithEvents Destination As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents SourceType As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tlpOcrConfidence As System.Windows.Forms.TableLayoutPanel
#End Region 
End Class
