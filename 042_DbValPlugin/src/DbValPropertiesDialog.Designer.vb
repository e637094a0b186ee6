<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class DbValPropertiesDialog
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
            m_oValidation.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents txtName As System.Windows.Forms.TextBox
    Public WithEvents cmdHelp As System.Windows.Forms.Button
    Public WithEvents cmdApply As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents lblDatabaseType As System.Windows.Forms.Label
    Public WithEvents linDBType As System.Windows.Forms.Label
    Public WithEvents cboDatabaseTypes As System.Windows.Forms.ComboBox
    Public WithEvents cmdWorkgroupBrowse As System.Windows.Forms.Button
    Public WithEvents txtWorkgroup As System.Windows.Forms.TextBox
    Public WithEvents txtConnection As System.Windows.Forms.TextBox
    Public WithEvents cmdConnectionBrowse As System.Windows.Forms.Button
    Public WithEvents txtUserName As System.Windows.Forms.TextBox
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    Public WithEvents lblWorkgroup As System.Windows.Forms.Label
    Public WithEvents lblConnection As System.Windows.Forms.Label
    Public WithEvents lblUserName As System.Windows.Forms.Label
    Public WithEvents lblPassword As System.Windows.Forms.Label
    Public WithEvents fraDBControls As System.Windows.Forms.Panel
    Public WithEvents databaseTabPage As System.Windows.Forms.TabPage
    Public WithEvents fraLinkBox As System.Windows.Forms.GroupBox
    Public WithEvents chkAutoFill As System.Windows.Forms.CheckBox
    Public WithEvents cboColumns As System.Windows.Forms.ComboBox
    Public WithEvents cboIndexFields As System.Windows.Forms.ComboBox
    Public WithEvents cboTables As System.Windows.Forms.ComboBox
    Public WithEvents lblMatchColumn As System.Windows.Forms.Label
    Public WithEvents lblIndexField As System.Windows.Forms.Label
    Public WithEvents lblValidateTable As System.Windows.Forms.Label
    Public WithEvents fraIndexVals As System.Windows.Forms.GroupBox
    Public WithEvents tableSettingsTabPage As System.Windows.Forms.TabPage
    Public WithEvents optDocumentPostprocess As System.Windows.Forms.RadioButton
    Public WithEvents optFieldPostprocess As System.Windows.Forms.RadioButton
    Public WithEvents optFieldPreprocess As System.Windows.Forms.RadioButton
    Public WithEvents optDocumentPreprocess As System.Windows.Forms.RadioButton
    Public WithEvents fraTriggers As System.Windows.Forms.GroupBox
    Public WithEvents optNoMatchContinue As System.Windows.Forms.RadioButton
    Public WithEvents optNoMatchRemain As System.Windows.Forms.RadioButton
    Public WithEvents fraNoMatchBehavior As System.Windows.Forms.GroupBox
    Public WithEvents optMultipleChoose As System.Windows.Forms.RadioButton
    Public WithEvents optMultipleContinue As System.Windows.Forms.RadioButton
    Public WithEvents optMultipleRemain As System.Windows.Forms.RadioButton
    Public WithEvents fraMultipleMatchBehavior As System.Windows.Forms.GroupBox
    Public WithEvents chkFatalErrorToQC As System.Windows.Forms.CheckBox
    Public WithEvents chkVerificationInValidation As System.Windows.Forms.CheckBox
    Public WithEvents chkNeverOverwrite As System.Windows.Forms.CheckBox
    Public WithEvents fraAdvanced As System.Windows.Forms.GroupBox
    Public WithEvents optionsTabPage As System.Windows.Forms.TabPage
    Public WithEvents optCacheWorkstationResults As System.Windows.Forms.RadioButton
    Public WithEvents optNoCacheWorkstationResults As System.Windows.Forms.RadioButton
    Public WithEvents chkDiscardCachedResultsAfterPeriod As System.Windows.Forms.CheckBox
    Public WithEvents lblDiscardCachedResultsAfterPeriod As System.Windows.Forms.Label
    Public WithEvents lblNumCacheResultsPerWorkstation As System.Windows.Forms.Label
    Public WithEvents fraCachingOptions As System.Windows.Forms.GroupBox
    Public WithEvents workstationTabPage As System.Windows.Forms.TabPage
    Public WithEvents optDBConnectThruACI As System.Windows.Forms.RadioButton
    Public WithEvents optDirectDBConnect As System.Windows.Forms.RadioButton
    Public WithEvents optNoCacheACIServerResults As System.Windows.Forms.RadioButton
    Public WithEvents optCacheACIServerResults As System.Windows.Forms.RadioButton
    Public WithEvents chkDiscardCachedAPIResultsAfterTime As System.Windows.Forms.CheckBox
    Public WithEvents lblDiscardCachedAPIResultsAfterTime As System.Windows.Forms.Label
    Public WithEvents lblNumResultsPerACIService As System.Windows.Forms.Label
    Public WithEvents fraACICacheOptions As System.Windows.Forms.GroupBox
    Public WithEvents fraACIServer As System.Windows.Forms.GroupBox
    Public WithEvents kcnServerTabPage As System.Windows.Forms.TabPage
    Public WithEvents tabDatabase As System.Windows.Forms.TabControl
    Public WithEvents lblName As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DbValPropertiesDialog))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.tabDatabase = New System.Windows.Forms.TabControl()
        Me.databaseTabPage = New System.Windows.Forms.TabPage()
        Me.lblDatabaseType = New System.Windows.Forms.Label()
        Me.linDBType = New System.Windows.Forms.Label()
        Me.cboDatabaseTypes = New System.Windows.Forms.ComboBox()
        Me.fraDBControls = New System.Windows.Forms.Panel()
        Me.cmdWorkgroupBrowse = New System.Windows.Forms.Button()
        Me.txtWorkgroup = New System.Windows.Forms.TextBox()
        Me.txtConnection = New System.Windows.Forms.TextBox()
        Me.cmdConnectionBrowse = New System.Windows.Forms.Button()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblWorkgroup = New System.Windows.Forms.Label()
        Me.lblConnection = New System.Windows.Forms.Label()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.tableSettingsTabPage = New System.Windows.Forms.TabPage()
        Me.fraIndexVals = New System.Windows.Forms.GroupBox()
        Me.fraLinkBox = New System.Windows.Forms.GroupBox()
        Me.databaseColumnDataGridView = New DatabaseColumnDataGridView()
        Me.chkAutoFill = New System.Windows.Forms.CheckBox()
        Me.cboColumns = New System.Windows.Forms.ComboBox()
        Me.cboIndexFields = New System.Windows.Forms.ComboBox()
        Me.cboTables = New System.Windows.Forms.ComboBox()
        Me.lblMatchColumn = New System.Windows.Forms.Label()
        Me.lblIndexField = New System.Windows.Forms.Label()
        Me.lblValidateTable = New System.Windows.Forms.Label()
        Me.optionsTabPage = New System.Windows.Forms.TabPage()
        Me.fraTriggers = New System.Windows.Forms.GroupBox()
        Me.optScriptDriven = New System.Windows.Forms.RadioButton()
        Me.optDocumentPostprocess = New System.Windows.Forms.RadioButton()
        Me.optFieldPostprocess = New System.Windows.Forms.RadioButton()
        Me.optFieldPreprocess = New System.Windows.Forms.RadioButton()
        Me.optDocumentPreprocess = New System.Windows.Forms.RadioButton()
        Me.fraNoMatchBehavior = New System.Windows.Forms.GroupBox()
        Me.optNoMatchContinue = New System.Windows.Forms.RadioButton()
        Me.optNoMatchRemain = New System.Windows.Forms.RadioButton()
        Me.fraMultipleMatchBehavior = New System.Windows.Forms.GroupBox()
        Me.optMultipleChoose = New System.Windows.Forms.RadioButton()
        Me.optMultipleContinue = New System.Windows.Forms.RadioButton()
        Me.optMultipleRemain = New System.Windows.Forms.RadioButton()
        Me.fraAdvanced = New System.Windows.Forms.GroupBox()
        Me.chkFatalErrorToQC = New System.Windows.Forms.CheckBox()
        Me.chkVerificationInValidation = New System.Windows.Forms.CheckBox()
        Me.chkNeverOverwrite = New System.Windows.Forms.CheckBox()
        Me.workstationTabPage = New System.Windows.Forms.TabPage()
        Me.fraCachingOptions = New System.Windows.Forms.GroupBox()
        Me.discardCachedResultsAfterPeriodUpDown = New System.Windows.Forms.NumericUpDown()
        Me.numCachedResultsPerWorkstationUpDown = New System.Windows.Forms.NumericUpDown()
        Me.optCacheWorkstationResults = New System.Windows.Forms.RadioButton()
        Me.optNoCacheWorkstationResults = New System.Windows.Forms.RadioButton()
        Me.chkDiscardCachedResultsAfterPeriod = New System.Windows.Forms.CheckBox()
        Me.lblDiscardCachedResultsAfterPeriod = New System.Windows.Forms.Label()
        Me.lblNumCacheResultsPerWorkstation = New System.Windows.Forms.Label()
        Me.kcnServerTabPage = New System.Windows.Forms.TabPage()
        Me.fraACIServer = New System.Windows.Forms.GroupBox()
        Me.optDBConnectThruACI = New System.Windows.Forms.RadioButton()
        Me.optDirectDBConnect = New System.Windows.Forms.RadioButton()
        Me.fraACICacheOptions = New System.Windows.Forms.GroupBox()
        Me.discardCachedAPIResultsAfterTimeUpDown = New System.Windows.Forms.NumericUpDown()
        Me.numResultsPerACIServiceUpDown = New System.Windows.Forms.NumericUpDown()
        Me.optNoCacheACIServerResults = New System.Windows.Forms.RadioButton()
        Me.optCacheACIServerResults = New System.Windows.Forms.RadioButton()
        Me.chkDiscardCachedAPIResultsAfterTime = New System.Windows.Forms.CheckBox()
        Me.lblDiscardCachedAPIResultsAfterTime = New System.Windows.Forms.Label()
        Me.lblNumResultsPerACIService = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.tabDatabase.SuspendLayout()
        Me.databaseTabPage.SuspendLayout()
        Me.fraDBControls.SuspendLayout()
        Me.tableSettingsTabPage.SuspendLayout()
        Me.fraIndexVals.SuspendLayout()
        Me.fraLinkBox.SuspendLayout()
        CType(Me.databaseColumnDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.optionsTabPage.SuspendLayout()
        Me.fraTriggers.SuspendLayout()
        Me.fraNoMatchBehavior.SuspendLayout()
        Me.fraMultipleMatchBehavior.SuspendLayout()
        Me.fraAdvanced.SuspendLayout()
        Me.workstationTabPage.SuspendLayout()
        Me.fraCachingOptions.SuspendLayout()
        CType(Me.discardCachedResultsAfterPeriodUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCachedResultsPerWorkstationUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.kcnServerTabPage.SuspendLayout()
        Me.fraACIServer.SuspendLayout()
        Me.fraACICacheOptions.SuspendLayout()
        CType(Me.discardCachedAPIResultsAfterTimeUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numResultsPerACIServiceUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtName
        '
        Me.txtName.AcceptsReturn = True
        Me.txtName.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtName, "txtName")
        Me.txtName.Name = "txtName"
        '
        'cmdHelp
        '
        resources.ApplyResources(Me.cmdHelp, "cmdHelp")
        Me.cmdHelp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdHelp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHelp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.UseVisualStyleBackColor = True
        '
        'cmdApply
        '
        resources.ApplyResources(Me.cmdApply, "cmdApply")
        Me.cmdApply.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApply.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApply.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'tabDatabase
        '
        Me.tabDatabase.Controls.Add(Me.databaseTabPage)
        Me.tabDatabase.Controls.Add(Me.tableSettingsTabPage)
        Me.tabDatabase.Controls.Add(Me.optionsTabPage)
        Me.tabDatabase.Controls.Add(Me.workstationTabPage)
        Me.tabDatabase.Controls.Add(Me.kcnServerTabPage)
        resources.ApplyResources(Me.tabDatabase, "tabDatabase")
        Me.tabDatabase.Name = "tabDatabase"
        Me.tabDatabase.SelectedIndex = 0
        '
        'databaseTabPage
        '
        Me.databaseTabPage.Controls.Add(Me.lblDatabaseType)
        Me.databaseTabPage.Controls.Add(Me.linDBType)
        Me.databaseTabPage.Controls.Add(Me.cboDatabaseTypes)
        Me.databaseTabPage.Controls.Add(Me.fraDBControls)
        resources.ApplyResources(Me.databaseTabPage, "databaseTabPage")
        Me.databaseTabPage.Name = "databaseTabPage"
        Me.databaseTabPage.UseVisualStyleBackColor = True
        '
        'lblDatabaseType
        '
        resources.ApplyResources(Me.lblDatabaseType, "lblDatabaseType")
        Me.lblDatabaseType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDatabaseType.Name = "lblDatabaseType"
        '
        'linDBType
        '
        Me.linDBType.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.linDBType.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.linDBType, "linDBType")
        Me.linDBType.Name = "linDBType"
        '
        'cboDatabaseTypes
        '
        Me.cboDatabaseTypes.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboDatabaseTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDatabaseTypes.Items.AddRange(New Object() {resources.GetString("cboDatabaseTypes.Items"), resources.GetString("cboDatabaseTypes.Items1")})
        resources.ApplyResources(Me.cboDatabaseTypes, "cboDatabaseTypes")
        Me.cboDatabaseTypes.Name = "cboDatabaseTypes"
        '
        'fraDBControls
        '
        Me.fraDBControls.Controls.Add(Me.cmdWorkgroupBrowse)
        Me.fraDBControls.Controls.Add(Me.txtWorkgroup)
        Me.fraDBControls.Controls.Add(Me.txtConnection)
        Me.fraDBControls.Controls.Add(Me.cmdConnectionBrowse)
        Me.fraDBControls.Controls.Add(Me.txtUserName)
        Me.fraDBControls.Controls.Add(Me.txtPassword)
        Me.fraDBControls.Controls.Add(Me.lblWorkgroup)
        Me.fraDBControls.Controls.Add(Me.lblConnection)
        Me.fraDBControls.Controls.Add(Me.lblUserName)
        Me.fraDBControls.Controls.Add(Me.lblPassword)
        Me.fraDBControls.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.fraDBControls, "fraDBControls")
        Me.fraDBControls.Name = "fraDBControls"
        '
        'cmdWorkgroupBrowse
        '
        resources.ApplyResources(Me.cmdWorkgroupBrowse, "cmdWorkgroupBrowse")
        Me.cmdWorkgroupBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.cmdWorkgroupBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdWorkgroupBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdWorkgroupBrowse.Name = "cmdWorkgroupBrowse"
        Me.cmdWorkgroupBrowse.UseVisualStyleBackColor = True
        '
        'txtWorkgroup
        '
        Me.txtWorkgroup.AcceptsReturn = True
        Me.txtWorkgroup.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtWorkgroup, "txtWorkgroup")
        Me.txtWorkgroup.Name = "txtWorkgroup"
        '
        'txtConnection
        '
        Me.txtConnection.AcceptsReturn = True
        Me.txtConnection.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtConnection, "txtConnection")
        Me.txtConnection.Name = "txtConnection"
        '
        'cmdConnectionBrowse
        '
        resources.ApplyResources(Me.cmdConnectionBrowse, "cmdConnectionBrowse")
        Me.cmdConnectionBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.cmdConnectionBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdConnectionBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdConnectionBrowse.Name = "cmdConnectionBrowse"
        Me.cmdConnectionBrowse.UseVisualStyleBackColor = True
        '
        'txtUserName
        '
        Me.txtUserName.AcceptsReturn = True
        Me.txtUserName.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtUserName, "txtUserName")
        Me.txtUserName.Name = "txtUserName"
        '
        'txtPassword
        '
        Me.txtPassword.AcceptsReturn = True
        Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        '
        'lblWorkgroup
        '
        Me.lblWorkgroup.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lblWorkgroup, "lblWorkgroup")
        Me.lblWorkgroup.Name = "lblWorkgroup"
        '
        'lblConnection
        '
        Me.lblConnection.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lblConnection, "lblConnection")
        Me.lblConnection.Name = "lblConnection"
        '
        'lblUserName
        '
        Me.lblUserName.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lblUserName, "lblUserName")
        Me.lblUserName.Name = "lblUserName"
        '
        'lblPassword
        '
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.Name = "lblPassword"
        '
        'tableSettingsTabPage
        '
        Me.tableSettingsTabPage.Controls.Add(Me.fraIndexVals)
        resources.ApplyResources(Me.tableSettingsTabPage, "tableSettingsTabPage")
        Me.tableSettingsTabPage.Name = "tableSettingsTabPage"
        Me.tableSettingsTabPage.UseVisualStyleBackColor = True
        '
        'fraIndexVals
        '
        Me.fraIndexVals.Controls.Add(Me.fraLinkBox)
        Me.fraIndexVals.Controls.Add(Me.chkAutoFill)
        Me.fraIndexVals.Controls.Add(Me.cboColumns)
        Me.fraIndexVals.Controls.Add(Me.cboIndexFields)
        Me.fraIndexVals.Controls.Add(Me.cboTables)
        Me.fraIndexVals.Controls.Add(Me.lblMatchColumn)
        Me.fraIndexVals.Controls.Add(Me.lblIndexField)
        Me.fraIndexVals.Controls.Add(Me.lblValidateTable)
        resources.ApplyResources(Me.fraIndexVals, "fraIndexVals")
        Me.fraIndexVals.Name = "fraIndexVals"
        Me.fraIndexVals.TabStop = False
        '
        'fraLinkBox
        '
        Me.fraLinkBox.Controls.Add(Me.databaseColumnDataGridView)
        resources.ApplyResources(Me.fraLinkBox, "fraLinkBox")
        Me.fraLinkBox.Name = "fraLinkBox"
        Me.fraLinkBox.TabStop = False
        '
        'databaseColumnDataGridView
        '
        Me.databaseColumnDataGridView.AllowUserToAddRows = False
        Me.databaseColumnDataGridView.AllowUserToDeleteRows = False
        Me.databaseColumnDataGridView.AllowUserToResizeRows = False
        Me.databaseColumnDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.databaseColumnDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.databaseColumnDataGridView.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Sunken
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.databaseColumnDataGridView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.databaseColumnDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.ActiveCaption
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ActiveCaptionText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.databaseColumnDataGridView.DefaultCellStyle = DataGridViewCellStyle2
        resources.ApplyResources(Me.databaseColumnDataGridView, "databaseColumnDataGridView")
        Me.databaseColumnDataGridView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.databaseColumnDataGridView.MultiSelect = False
        Me.databaseColumnDataGridView.Name = "databaseColumnDataGridView"
        Me.databaseColumnDataGridView.RowHeadersVisible = False
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.databaseColumnDataGridView.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.databaseColumnDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.databaseColumnDataGridView.SetupData = Nothing
        Me.databaseColumnDataGridView.StandardTab = True
        '
        'chkAutoFill
        '
        resources.ApplyResources(Me.chkAutoFill, "chkAutoFill")
        Me.chkAutoFill.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAutoFill.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAutoFill.Name = "chkAutoFill"
        Me.chkAutoFill.UseVisualStyleBackColor = True
        '
        'cboColumns
        '
        Me.cboColumns.BackColor = System.Drawing.SystemColors.Window
        Me.cboColumns.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboColumns.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColumns.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.cboColumns, "cboColumns")
        Me.cboColumns.Name = "cboColumns"
        Me.cboColumns.Sorted = True
        '
        'cboIndexFields
        '
        Me.cboIndexFields.BackColor = System.Drawing.SystemColors.Window
        Me.cboIndexFields.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboIndexFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIndexFields.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.cboIndexFields, "cboIndexFields")
        Me.cboIndexFields.Name = "cboIndexFields"
        Me.cboIndexFields.Sorted = True
        '
        'cboTables
        '
        Me.cboTables.BackColor = System.Drawing.SystemColors.Window
        Me.cboTables.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboTables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTables.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.cboTables, "cboTables")
        Me.cboTables.Name = "cboTables"
        Me.cboTables.Sorted = True
        '
        'lblMatchColumn
        '
        resources.ApplyResources(Me.lblMatchColumn, "lblMatchColumn")
        Me.lblMatchColumn.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMatchColumn.Name = "lblMatchColumn"
        '
        'lblIndexField
        '
        resources.ApplyResources(Me.lblIndexField, "lblIndexField")
        Me.lblIndexField.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIndexField.Name = "lblIndexField"
        '
        'lblValidateTable
        '
        resources.ApplyResources(Me.lblValidateTable, "lblValidateTable")
        Me.lblValidateTable.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblValidateTable.Name = "lblValidateTable"
        '
        'optionsTabPage
        '
        Me.optionsTabPage.Controls.Add(Me.fraTriggers)
        Me.optionsTabPage.Controls.Add(Me.fraNoMatchBehavior)
        Me.optionsTabPage.Controls.Add(Me.fraMultipleMatchBehavior)
        Me.optionsTabPage.Controls.Add(Me.fraAdvanced)
        resources.ApplyResources(Me.optionsTabPage, "optionsTabPage")
        Me.optionsTabPage.Name = "optionsTabPage"
        Me.optionsTabPage.UseVisualStyleBackColor = True
        '
        'fraTriggers
        '
        Me.fraTriggers.Controls.Add(Me.optScriptDriven)
        Me.fraTriggers.Controls.Add(Me.optDocumentPostprocess)
        Me.fraTriggers.Controls.Add(Me.optFieldPostprocess)
        Me.fraTriggers.Controls.Add(Me.optFieldPreprocess)
        Me.fraTriggers.Controls.Add(Me.optDocumentPreprocess)
        resources.ApplyResources(Me.fraTriggers, "fraTriggers")
        Me.fraTriggers.Name = "fraTriggers"
        Me.fraTriggers.TabStop = False
        '
        'optScriptDriven
        '
        resources.ApplyResources(Me.optScriptDriven, "optScriptDriven")
        Me.optScriptDriven.Name = "optScriptDriven"
        Me.optScriptDriven.TabStop = True
        Me.optScriptDriven.UseVisualStyleBackColor = True
        '
        'optDocumentPostprocess
        '
        resources.ApplyResources(Me.optDocumentPostprocess, "optDocumentPostprocess")
        Me.optDocumentPostprocess.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDocumentPostprocess.Name = "optDocumentPostprocess"
        Me.optDocumentPostprocess.UseVisualStyleBackColor = True
        '
        'optFieldPostprocess
        '
        resources.ApplyResources(Me.optFieldPostprocess, "optFieldPostprocess")
        Me.optFieldPostprocess.Cursor = System.Windows.Forms.Cursors.Default
        Me.optFieldPostprocess.Name = "optFieldPostprocess"
        Me.optFieldPostprocess.UseVisualStyleBackColor = True
        '
        'optFieldPreprocess
        '
        resources.ApplyResources(Me.optFieldPreprocess, "optFieldPreprocess")
        Me.optFieldPreprocess.Cursor = System.Windows.Forms.Cursors.Default
        Me.optFieldPreprocess.Name = "optFieldPreprocess"
        Me.optFieldPreprocess.UseVisualStyleBackColor = True
        '
        'optDocumentPreprocess
        '
        resources.ApplyResources(Me.optDocumentPreprocess, "optDocumentPreprocess")
        Me.optDocumentPreprocess.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDocumentPreprocess.Name = "optDocumentPreprocess"
        Me.optDocumentPreprocess.UseVisualStyleBackColor = True
        '
        'fraNoMatchBehavior
        '
        Me.fraNoMatchBehavior.Controls.Add(Me.optNoMatchContinue)
        Me.fraNoMatchBehavior.Controls.Add(Me.optNoMatchRemain)
        resources.ApplyResources(Me.fraNoMatchBehavior, "fraNoMatchBehavior")
        Me.fraNoMatchBehavior.Name = "fraNoMatchBehavior"
        Me.fraNoMatchBehavior.TabStop = False
        '
        'optNoMatchContinue
        '
        resources.ApplyResources(Me.optNoMatchContinue, "optNoMatchContinue")
        Me.optNoMatchContinue.Cursor = System.Windows.Forms.Cursors.Default
        Me.optNoMatchContinue.Name = "optNoMatchContinue"
        Me.optNoMatchContinue.UseVisualStyleBackColor = True
        '
        'optNoMatchRemain
        '
        resources.ApplyResources(Me.optNoMatchRemain, "optNoMatchRemain")
        Me.optNoMatchRemain.Cursor = System.Windows.Forms.Cursors.Default
        Me.optNoMatchRemain.Name = "optNoMatchRemain"
        Me.optNoMatchRemain.UseVisualStyleBackColor = True
        '
        'fraMultipleMatchBehavior
        '
        Me.fraMultipleMatchBehavior.Controls.Add(Me.optMultipleChoose)
        Me.fraMultipleMatchBehavior.Controls.Add(Me.optMultipleContinue)
        Me.fraMultipleMatchBehavior.Controls.Add(Me.optMultipleRemain)
        resources.ApplyResources(Me.fraMultipleMatchBehavior, "fraMultipleMatchBehavior")
        Me.fraMultipleMatchBehavior.Name = "fraMultipleMatchBehavior"
        Me.fraMultipleMatchBehavior.TabStop = False
        '
        'optMultipleChoose
        '
        resources.ApplyResources(Me.optMultipleChoose, "optMultipleChoose")
        Me.optMultipleChoose.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMultipleChoose.Name = "optMultipleChoose"
        Me.optMultipleChoose.UseVisualStyleBackColor = True
        '
        'optMultipleContinue
        '
        resources.ApplyResources(Me.optMultipleContinue, "optMultipleContinue")
        Me.optMultipleContinue.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMultipleContinue.Name = "optMultipleContinue"
        Me.optMultipleContinue.UseVisualStyleBackColor = True
        '
        'optMultipleRemain
        '
        resources.ApplyResources(Me.optMultipleRemain, "optMultipleRemain")
        Me.optMultipleRemain.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMultipleRemain.Name = "optMultipleRemain"
        Me.optMultipleRemain.UseVisualStyleBackColor = True
        '
        'fraAdvanced
        '
        Me.fraAdvanced.Controls.Add(Me.chkFatalErrorToQC)
        Me.fraAdvanced.Controls.Add(Me.chkVerificationInValidation)
        Me.fraAdvanced.Controls.Add(Me.chkNeverOverwrite)
        resources.ApplyResources(Me.fraAdvanced, "fraAdvanced")
        Me.fraAdvanced.Name = "fraAdvanced"
        Me.fraAdvanced.TabStop = False
        '
        'chkFatalErrorToQC
        '
        resources.ApplyResources(Me.chkFatalErrorToQC, "chkFatalErrorToQC")
        Me.chkFatalErrorToQC.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkFatalErrorToQC.Name = "chkFatalErrorToQC"
        Me.chkFatalErrorToQC.UseVisualStyleBackColor = True
        '
        'chkVerificationInValidation
        '
        resources.ApplyResources(Me.chkVerificationInValidation, "chkVerificationInValidation")
        Me.chkVerificationInValidation.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkVerificationInValidation.Name = "chkVerificationInValidation"
        Me.chkVerificationInValidation.UseVisualStyleBackColor = True
        '
        'chkNeverOverwrite
        '
        resources.ApplyResources(Me.chkNeverOverwrite, "chkNeverOverwrite")
        Me.chkNeverOverwrite.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkNeverOverwrite.Name = "chkNeverOverwrite"
        Me.chkNeverOverwrite.UseVisualStyleBackColor = True
        '
        'workstationTabPage
        '
        Me.workstationTabPage.Controls.Add(Me.fraCachingOptions)
        resources.ApplyResources(Me.workstationTabPage, "workstationTabPage")
        Me.workstationTabPage.Name = "workstationTabPage"
        Me.workstationTabPage.UseVisualStyleBackColor = True
        '
        'fraCachingOptions
        '
        Me.fraCachingOptions.Controls.Add(Me.discardCachedResultsAfterPeriodUpDown)
        Me.fraCachingOptions.Controls.Add(Me.numCachedResultsPerWorkstationUpDown)
        Me.fraCachingOptions.Controls.Add(Me.optCacheWorkstationResults)
        Me.fraCachingOptions.Controls.Add(Me.optNoCacheWorkstationResults)
        Me.fraCachingOptions.Controls.Add(Me.chkDiscardCachedResultsAfterPeriod)
        Me.fraCachingOptions.Controls.Add(Me.lblDiscardCachedResultsAfterPeriod)
        Me.fraCachingOptions.Controls.Add(Me.lblNumCacheResultsPerWorkstation)
        resources.ApplyResources(Me.fraCachingOptions, "fraCachingOptions")
        Me.fraCachingOptions.Name = "fraCachingOptions"
        Me.fraCachingOptions.TabStop = False
        '
        'discardCachedResultsAfterPeriodUpDown
        '
        resources.ApplyResources(Me.discardCachedResultsAfterPeriodUpDown, "discardCachedResultsAfterPeriodUpDown")
        Me.discardCachedResultsAfterPeriodUpDown.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.discardCachedResultsAfterPeriodUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.discardCachedResultsAfterPeriodUpDown.Name = "discardCachedResultsAfterPeriodUpDown"
        Me.discardCachedResultsAfterPeriodUpDown.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'numCachedResultsPerWorkstationUpDown
        '
        resources.ApplyResources(Me.numCachedResultsPerWorkstationUpDown, "numCachedResultsPerWorkstationUpDown")
        Me.numCachedResultsPerWorkstationUpDown.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.numCachedResultsPerWorkstationUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCachedResultsPerWorkstationUpDown.Name = "numCachedResultsPerWorkstationUpDown"
        Me.numCachedResultsPerWorkstationUpDown.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'optCacheWorkstationResults
        '
        resources.ApplyResources(Me.optCacheWorkstationResults, "optCacheWorkstationResults")
        Me.optCacheWorkstationResults.Cursor = System.Windows.Forms.Cursors.Default
        Me.optCacheWorkstationResults.Name = "optCacheWorkstationResults"
        Me.optCacheWorkstationResults.UseVisualStyleBackColor = True
        '
        'optNoCacheWorkstationResults
        '
        resources.ApplyResources(Me.optNoCacheWorkstationResults, "optNoCacheWorkstationResults")
        Me.optNoCacheWorkstationResults.Checked = True
        Me.optNoCacheWorkstationResults.Cursor = System.Windows.Forms.Cursors.Default
        Me.optNoCacheWorkstationResults.Name = "optNoCacheWorkstationResults"
        Me.optNoCacheWorkstationResults.TabStop = True
        Me.optNoCacheWorkstationResults.UseVisualStyleBackColor = True
        '
        'chkDiscardCachedResultsAfterPeriod
        '
        resources.ApplyResources(Me.chkDiscardCachedResultsAfterPeriod, "chkDiscardCachedResultsAfterPeriod")
        Me.chkDiscardCachedResultsAfterPeriod.Checked = True
        Me.chkDiscardCachedResultsAfterPeriod.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDiscardCachedResultsAfterPeriod.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkDiscardCachedResultsAfterPeriod.Name = "chkDiscardCachedResultsAfterPeriod"
        Me.chkDiscardCachedResultsAfterPeriod.UseVisualStyleBackColor = True
        '
        'lblDiscardCachedResultsAfterPeriod
        '
        resources.ApplyResources(Me.lblDiscardCachedResultsAfterPeriod, "lblDiscardCachedResultsAfterPeriod")
        Me.lblDiscardCachedResultsAfterPeriod.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDiscardCachedResultsAfterPeriod.Name = "lblDiscardCachedResultsAfterPeriod"
        '
        'lblNumCacheResultsPerWorkstation
        '
        resources.ApplyResources(Me.lblNumCacheResultsPerWorkstation, "lblNumCacheResultsPerWorkstation")
        Me.lblNumCacheResultsPerWorkstation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNumCacheResultsPerWorkstation.Name = "lblNumCacheResultsPerWorkstation"
        '
        'kcnServerTabPage
        '
        Me.kcnServerTabPage.Controls.Add(Me.fraACIServer)
        resources.ApplyResources(Me.kcnServerTabPage, "kcnServerTabPage")
        Me.kcnServerTabPage.Name = "kcnServerTabPage"
        Me.kcnServerTabPage.UseVisualStyleBackColor = True
        '
        'fraACIServer
        '
        Me.fraACIServer.Controls.Add(Me.optDBConnectThruACI)
        Me.fraACIServer.Controls.Add(Me.optDirectDBConnect)
        Me.fraACIServer.Controls.Add(Me.fraACICacheOptions)
        resources.ApplyResources(Me.fraACIServer, "fraACIServer")
        Me.fraACIServer.Name = "fraACIServer"
        Me.fraACIServer.TabStop = False
        '
        'optDBConnectThruACI
        '
        resources.ApplyResources(Me.optDBConnectThruACI, "optDBConnectThruACI")
        Me.optDBConnectThruACI.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDBConnectThruACI.Name = "optDBConnectThruACI"
        Me.optDBConnectThruACI.UseVisualStyleBackColor = True
        '
        'optDirectDBConnect
        '
        resources.ApplyResources(Me.optDirectDBConnect, "optDirectDBConnect")
        Me.optDirectDBConnect.Checked = True
        Me.optDirectDBConnect.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDirectDBConnect.Name = "optDirectDBConnect"
        Me.optDirectDBConnect.TabStop = True
        Me.optDirectDBConnect.UseVisualStyleBackColor = True
        '
        'fraACICacheOptions
        '
        Me.fraACICacheOptions.Controls.Add(Me.discardCachedAPIResultsAfterTimeUpDown)
        Me.fraACICacheOptions.Controls.Add(Me.numResultsPerACIServiceUpDown)
        Me.fraACICacheOptions.Controls.Add(Me.optNoCacheACIServerResults)
        Me.fraACICacheOptions.Controls.Add(Me.optCacheACIServerResults)
        Me.fraACICacheOptions.Controls.Add(Me.chkDiscardCachedAPIResultsAfterTime)
        Me.fraACICacheOptions.Controls.Add(Me.lblDiscardCachedAPIResultsAfterTime)
        Me.fraACICacheOptions.Controls.Add(Me.lblNumResultsPerACIService)
        resources.ApplyResources(Me.fraACICacheOptions, "fraACICacheOptions")
        Me.fraACICacheOptions.Name = "fraACICacheOptions"
        Me.fraACICacheOptions.TabStop = False
        '
        'discardCachedAPIResultsAfterTimeUpDown
        '
        resources.ApplyResources(Me.discardCachedAPIResultsAfterTimeUpDown, "discardCachedAPIResultsAfterTimeUpDown")
        Me.discardCachedAPIResultsAfterTimeUpDown.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.discardCachedAPIResultsAfterTimeUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.discardCachedAPIResultsAfterTimeUpDown.Name = "discardCachedAPIResultsAfterTimeUpDown"
        Me.discardCachedAPIResultsAfterTimeUpDown.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'numResultsPerACIServiceUpDown
        '
        resources.ApplyResources(Me.numResultsPerACIServiceUpDown, "numResultsPerACIServiceUpDown")
        Me.numResultsPerACIServiceUpDown.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.numResultsPerACIServiceUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numResultsPerACIServiceUpDown.Name = "numResultsPerACIServiceUpDown"
        Me.numResultsPerACIServiceUpDown.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'optNoCacheACIServerResults
        '
        resources.ApplyResources(Me.optNoCacheACIServerResults, "optNoCacheACIServerResults")
        Me.optNoCacheACIServerResults.Checked = True
        Me.optNoCacheACIServerResults.Cursor = System.Windows.Forms.Cursors.Default
        Me.optNoCacheACIServerResults.Name = "optNoCacheACIServerResults"
        Me.optNoCacheACIServerResults.TabStop = True
        Me.optNoCacheACIServerResults.UseVisualStyleBackColor = True
        '
        'optCacheACIServerResults
        '
        resources.ApplyResources(Me.optCacheACIServerResults, "optCacheACIServerResults")
        Me.optCacheACIServerResults.Cursor = System.Windows.Forms.Cursors.Default
        Me.optCacheACIServerResults.Name = "optCacheACIServerResults"
        Me.optCacheACIServerResults.UseVisualStyleBackColor = True
        '
        'chkDiscardCachedAPIResultsAfterTime
        '
        resources.ApplyResources(Me.chkDiscardCachedAPIResultsAfterTime, "chkDiscardCachedAPIResultsAfterTime")
        Me.chkDiscardCachedAPIResultsAfterTime.Checked = True
        Me.chkDiscardCachedAPIResultsAfterTime.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDiscardCachedAPIResultsAfterTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkDiscardCachedAPIResultsAfterTime.Name = "chkDiscardCachedAPIResultsAfterTime"
        Me.chkDiscardCachedAPIResultsAfterTime.UseVisualStyleBackColor = True
        '
        'lblDiscardCachedAPIResultsAfterTime
        '
        resources.ApplyResources(Me.lblDiscardCachedAPIResultsAfterTime, "lblDiscardCachedAPIResultsAfterTime")
        Me.lblDiscardCachedAPIResultsAfterTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDiscardCachedAPIResultsAfterTime.Name = "lblDiscardCachedAPIResultsAfterTime"
        '
        'lblNumResultsPerACIService
        '
        resources.ApplyResources(Me.lblNumResultsPerACIService, "lblNumResultsPerACIService")
        Me.lblNumResultsPerACIService.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNumResultsPerACIService.Name = "lblNumResultsPerACIService"
        '
        'lblName
        '
        resources.ApplyResources(Me.lblName, "lblName")
        Me.lblName.BackColor = System.Drawing.SystemColors.Control
        Me.lblName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblName.Name = "lblName"
        '
        'DbValPropertiesDialog
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.tabDatabase)
        Me.Controls.Add(Me.lblName)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DbValPropertiesDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.tabDatabase.ResumeLayout(False)
        Me.databaseTabPage.ResumeLayout(False)
        Me.databaseTabPage.PerformLayout()
        Me.fraDBControls.ResumeLayout(False)
        Me.fraDBControls.PerformLayout()
        Me.tableSettingsTabPage.ResumeLayout(False)
        Me.fraIndexVals.ResumeLayout(False)
        Me.fraIndexVals.PerformLayout()
        Me.fraLinkBox.ResumeLayout(False)
        CType(Me.databaseColumnDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.optionsTabPage.ResumeLayout(False)
        Me.fraTriggers.ResumeLayout(False)
        Me.fraTriggers.PerformLayout()
        Me.fraNoMatchBehavior.ResumeLayout(False)
        Me.fraNoMatchBehavior.PerformLayout()
        Me.fraMultipleMatchBehavior.ResumeLayout(False)
        Me.fraMultipleMatchBehavior.PerformLayout()
        Me.fraAdvanced.ResumeLayout(False)
        Me.fraAdvanced.PerformLayout()
        Me.workstationTabPage.ResumeLayout(False)
        Me.fraCachingOptions.ResumeLayout(False)
        Me.fraCachingOptions.PerformLayout()
        CType(Me.discardCachedResultsAfterPeriodUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCachedResultsPerWorkstationUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.kcnServerTabPage.ResumeLayout(False)
        Me.fraACIServer.ResumeLayout(False)
        Me.fraACIServer.PerformLayout()
        Me.fraACICacheOptions.ResumeLayout(False)
        Me.fraACICacheOptions.PerformLayout()
        CType(Me.discardCachedAPIResultsAfterTimeUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numResultsPerACIServiceUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
    Friend WithEvents numResultsPerACIServiceUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents discardCachedAPIResultsAfterTimeUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents discardCachedResultsAfterPeriodUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents numCachedResultsPerWorkstationUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents databaseColumnDataGridView As DatabaseColumnDataGridView
    Friend WithEvents optScriptDriven As System.Windows.Forms.RadioButton
End Class
