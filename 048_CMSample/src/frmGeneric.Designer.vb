Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGeneric
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents btnPageBrowse As System.Windows.Forms.Button
	Public WithEvents txtPageFile As System.Windows.Forms.TextBox
	Public WithEvents chkNewDocument As System.Windows.Forms.CheckBox
	Public WithEvents btnCreatePage As System.Windows.Forms.Button
	Public WithEvents Label10 As System.Windows.Forms.Label
	Public WithEvents Frame7 As System.Windows.Forms.GroupBox
	Public WithEvents btnSetCustomString As System.Windows.Forms.Button
	Public WithEvents btnGetCustomString As System.Windows.Forms.Button
	Public WithEvents txtCustomStringValue As System.Windows.Forms.TextBox
	Public WithEvents txtCustomStringName As System.Windows.Forms.TextBox
	Public WithEvents Label9 As System.Windows.Forms.Label
	Public WithEvents Label8 As System.Windows.Forms.Label
	Public WithEvents Frame6 As System.Windows.Forms.GroupBox
	Public WithEvents btnCloseDocs As System.Windows.Forms.Button
	Public WithEvents Frame5 As System.Windows.Forms.GroupBox
	Public WithEvents btnCopyDoc As System.Windows.Forms.Button
	Public WithEvents btnCorruptDoc As System.Windows.Forms.Button
	Public WithEvents Frame4 As System.Windows.Forms.GroupBox
	Public WithEvents txtEndDoc As System.Windows.Forms.TextBox
	Public WithEvents txtStartDoc As System.Windows.Forms.TextBox
	Public WithEvents btnOpenDocs As System.Windows.Forms.Button
	Public WithEvents Label7 As System.Windows.Forms.Label
	Public WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents lblDocCount As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	Public WithEvents cmdReleaseStat As System.Windows.Forms.Button
	Public WithEvents cmdNonImageFiles As System.Windows.Forms.Button
	Public WithEvents btnCorruptBatch As System.Windows.Forms.Button
	Public WithEvents btnCopyBatch As System.Windows.Forms.Button
	Public WithEvents lblProcess As System.Windows.Forms.GroupBox
	Public WithEvents btnSelect As System.Windows.Forms.Button
	Public WithEvents btnOpenNext As System.Windows.Forms.Button
	Public WithEvents cmbProcessMode As System.Windows.Forms.ComboBox
	Public WithEvents chkSetup As System.Windows.Forms.CheckBox
	Public WithEvents btnOpenSpecific As System.Windows.Forms.Button
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents btnCloseBatch As System.Windows.Forms.Button
	Public WithEvents cmbState As System.Windows.Forms.ComboBox
	Public WithEvents txtErrString As System.Windows.Forms.TextBox
	Public WithEvents txtErrNum As System.Windows.Forms.TextBox
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents cdFileDialog As System.Windows.Forms.OpenFileDialog
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGeneric))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cdFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.Frame7 = New System.Windows.Forms.GroupBox()
        Me.btnPageBrowse = New System.Windows.Forms.Button()
        Me.txtPageFile = New System.Windows.Forms.TextBox()
        Me.chkNewDocument = New System.Windows.Forms.CheckBox()
        Me.btnCreatePage = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Frame6 = New System.Windows.Forms.GroupBox()
        Me.btnSetCustomString = New System.Windows.Forms.Button()
        Me.btnGetCustomString = New System.Windows.Forms.Button()
        Me.txtCustomStringValue = New System.Windows.Forms.TextBox()
        Me.txtCustomStringName = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Frame5 = New System.Windows.Forms.GroupBox()
        Me.btnCloseDocs = New System.Windows.Forms.Button()
        Me.Frame4 = New System.Windows.Forms.GroupBox()
        Me.btnCopyDoc = New System.Windows.Forms.Button()
        Me.btnCorruptDoc = New System.Windows.Forms.Button()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.txtEndDoc = New System.Windows.Forms.TextBox()
        Me.txtStartDoc = New System.Windows.Forms.TextBox()
        Me.btnOpenDocs = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblDocCount = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblProcess = New System.Windows.Forms.GroupBox()
        Me.cmdReleaseStat = New System.Windows.Forms.Button()
        Me.cmdNonImageFiles = New System.Windows.Forms.Button()
        Me.btnCorruptBatch = New System.Windows.Forms.Button()
        Me.btnCopyBatch = New System.Windows.Forms.Button()
        Me.btnSelect = New System.Windows.Forms.Button()
        Me.btnOpenNext = New System.Windows.Forms.Button()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.cmbProcessMode = New System.Windows.Forms.ComboBox()
        Me.chkSetup = New System.Windows.Forms.CheckBox()
        Me.btnOpenSpecific = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.btnCloseBatch = New System.Windows.Forms.Button()
        Me.cmbState = New System.Windows.Forms.ComboBox()
        Me.txtErrString = New System.Windows.Forms.TextBox()
        Me.txtErrNum = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Frame7.SuspendLayout()
        Me.Frame6.SuspendLayout()
        Me.Frame5.SuspendLayout()
        Me.Frame4.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.lblProcess.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.Frame2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame7
        '
        Me.Frame7.BackColor = System.Drawing.SystemColors.Control
        Me.Frame7.Controls.Add(Me.btnPageBrowse)
        Me.Frame7.Controls.Add(Me.txtPageFile)
        Me.Frame7.Controls.Add(Me.chkNewDocument)
        Me.Frame7.Controls.Add(Me.btnCreatePage)
        Me.Frame7.Controls.Add(Me.Label10)
        Me.Frame7.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Frame7, "Frame7")
        Me.Frame7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame7.Name = "Frame7"
        Me.Frame7.TabStop = False
        '
        'btnPageBrowse
        '
        Me.btnPageBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.btnPageBrowse.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnPageBrowse, "btnPageBrowse")
        Me.btnPageBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnPageBrowse.Name = "btnPageBrowse"
        Me.btnPageBrowse.UseVisualStyleBackColor = False
        '
        'txtPageFile
        '
        Me.txtPageFile.AcceptsReturn = True
        Me.txtPageFile.BackColor = System.Drawing.SystemColors.Window
        Me.txtPageFile.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtPageFile, "txtPageFile")
        Me.txtPageFile.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPageFile.Name = "txtPageFile"
        '
        'chkNewDocument
        '
        Me.chkNewDocument.BackColor = System.Drawing.SystemColors.Control
        Me.chkNewDocument.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.chkNewDocument, "chkNewDocument")
        Me.chkNewDocument.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkNewDocument.Name = "chkNewDocument"
        Me.chkNewDocument.UseVisualStyleBackColor = False
        '
        'btnCreatePage
        '
        Me.btnCreatePage.BackColor = System.Drawing.SystemColors.Control
        Me.btnCreatePage.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnCreatePage, "btnCreatePage")
        Me.btnCreatePage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCreatePage.Name = "btnCreatePage"
        Me.btnCreatePage.UseVisualStyleBackColor = False
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Name = "Label10"
        '
        'Frame6
        '
        Me.Frame6.BackColor = System.Drawing.SystemColors.Control
        Me.Frame6.Controls.Add(Me.btnSetCustomString)
        Me.Frame6.Controls.Add(Me.btnGetCustomString)
        Me.Frame6.Controls.Add(Me.txtCustomStringValue)
        Me.Frame6.Controls.Add(Me.txtCustomStringName)
        Me.Frame6.Controls.Add(Me.Label9)
        Me.Frame6.Controls.Add(Me.Label8)
        Me.Frame6.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Frame6, "Frame6")
        Me.Frame6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame6.Name = "Frame6"
        Me.Frame6.TabStop = False
        '
        'btnSetCustomString
        '
        Me.btnSetCustomString.BackColor = System.Drawing.SystemColors.Control
        Me.btnSetCustomString.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnSetCustomString, "btnSetCustomString")
        Me.btnSetCustomString.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSetCustomString.Name = "btnSetCustomString"
        Me.btnSetCustomString.UseVisualStyleBackColor = False
        '
        'btnGetCustomString
        '
        Me.btnGetCustomString.BackColor = System.Drawing.SystemColors.Control
        Me.btnGetCustomString.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnGetCustomString, "btnGetCustomString")
        Me.btnGetCustomString.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnGetCustomString.Name = "btnGetCustomString"
        Me.btnGetCustomString.UseVisualStyleBackColor = False
        '
        'txtCustomStringValue
        '
        Me.txtCustomStringValue.AcceptsReturn = True
        Me.txtCustomStringValue.BackColor = System.Drawing.SystemColors.Window
        Me.txtCustomStringValue.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtCustomStringValue, "txtCustomStringValue")
        Me.txtCustomStringValue.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCustomStringValue.Name = "txtCustomStringValue"
        '
        'txtCustomStringName
        '
        Me.txtCustomStringName.AcceptsReturn = True
        Me.txtCustomStringName.BackColor = System.Drawing.SystemColors.Window
        Me.txtCustomStringName.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtCustomStringName, "txtCustomStringName")
        Me.txtCustomStringName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCustomStringName.Name = "txtCustomStringName"
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Name = "Label9"
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Name = "Label8"
        '
        'Frame5
        '
        Me.Frame5.BackColor = System.Drawing.SystemColors.Control
        Me.Frame5.Controls.Add(Me.btnCloseDocs)
        Me.Frame5.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Frame5, "Frame5")
        Me.Frame5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame5.Name = "Frame5"
        Me.Frame5.TabStop = False
        '
        'btnCloseDocs
        '
        Me.btnCloseDocs.BackColor = System.Drawing.SystemColors.Control
        Me.btnCloseDocs.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnCloseDocs, "btnCloseDocs")
        Me.btnCloseDocs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCloseDocs.Name = "btnCloseDocs"
        Me.btnCloseDocs.UseVisualStyleBackColor = False
        '
        'Frame4
        '
        Me.Frame4.BackColor = System.Drawing.SystemColors.Control
        Me.Frame4.Controls.Add(Me.btnCopyDoc)
        Me.Frame4.Controls.Add(Me.btnCorruptDoc)
        Me.Frame4.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Frame4, "Frame4")
        Me.Frame4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame4.Name = "Frame4"
        Me.Frame4.TabStop = False
        '
        'btnCopyDoc
        '
        Me.btnCopyDoc.BackColor = System.Drawing.SystemColors.Control
        Me.btnCopyDoc.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnCopyDoc, "btnCopyDoc")
        Me.btnCopyDoc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCopyDoc.Name = "btnCopyDoc"
        Me.btnCopyDoc.UseVisualStyleBackColor = False
        '
        'btnCorruptDoc
        '
        Me.btnCorruptDoc.BackColor = System.Drawing.SystemColors.Control
        Me.btnCorruptDoc.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnCorruptDoc, "btnCorruptDoc")
        Me.btnCorruptDoc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCorruptDoc.Name = "btnCorruptDoc"
        Me.btnCorruptDoc.UseVisualStyleBackColor = False
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.txtEndDoc)
        Me.Frame3.Controls.Add(Me.txtStartDoc)
        Me.Frame3.Controls.Add(Me.btnOpenDocs)
        Me.Frame3.Controls.Add(Me.Label7)
        Me.Frame3.Controls.Add(Me.Label6)
        Me.Frame3.Controls.Add(Me.lblDocCount)
        Me.Frame3.Controls.Add(Me.Label5)
        Me.Frame3.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Frame3, "Frame3")
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Name = "Frame3"
        Me.Frame3.TabStop = False
        '
        'txtEndDoc
        '
        Me.txtEndDoc.AcceptsReturn = True
        Me.txtEndDoc.BackColor = System.Drawing.SystemColors.Window
        Me.txtEndDoc.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtEndDoc, "txtEndDoc")
        Me.txtEndDoc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEndDoc.Name = "txtEndDoc"
        '
        'txtStartDoc
        '
        Me.txtStartDoc.AcceptsReturn = True
        Me.txtStartDoc.BackColor = System.Drawing.SystemColors.Window
        Me.txtStartDoc.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtStartDoc, "txtStartDoc")
        Me.txtStartDoc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtStartDoc.Name = "txtStartDoc"
        '
        'btnOpenDocs
        '
        Me.btnOpenDocs.BackColor = System.Drawing.SystemColors.Control
        Me.btnOpenDocs.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnOpenDocs, "btnOpenDocs")
        Me.btnOpenDocs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOpenDocs.Name = "btnOpenDocs"
        Me.btnOpenDocs.UseVisualStyleBackColor = False
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Name = "Label7"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Name = "Label6"
        '
        'lblDocCount
        '
        Me.lblDocCount.BackColor = System.Drawing.SystemColors.Control
        Me.lblDocCount.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lblDocCount, "lblDocCount")
        Me.lblDocCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDocCount.Name = "lblDocCount"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Name = "Label5"
        '
        'lblProcess
        '
        Me.lblProcess.BackColor = System.Drawing.SystemColors.Control
        Me.lblProcess.Controls.Add(Me.cmdReleaseStat)
        Me.lblProcess.Controls.Add(Me.cmdNonImageFiles)
        Me.lblProcess.Controls.Add(Me.btnCorruptBatch)
        Me.lblProcess.Controls.Add(Me.btnCopyBatch)
        Me.lblProcess.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.lblProcess, "lblProcess")
        Me.lblProcess.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProcess.Name = "lblProcess"
        Me.lblProcess.TabStop = False
        '
        'cmdReleaseStat
        '
        Me.cmdReleaseStat.BackColor = System.Drawing.SystemColors.Control
        Me.cmdReleaseStat.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdReleaseStat, "cmdReleaseStat")
        Me.cmdReleaseStat.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdReleaseStat.Name = "cmdReleaseStat"
        Me.cmdReleaseStat.UseVisualStyleBackColor = False
        '
        'cmdNonImageFiles
        '
        Me.cmdNonImageFiles.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNonImageFiles.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdNonImageFiles, "cmdNonImageFiles")
        Me.cmdNonImageFiles.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNonImageFiles.Name = "cmdNonImageFiles"
        Me.cmdNonImageFiles.UseVisualStyleBackColor = False
        '
        'btnCorruptBatch
        '
        Me.btnCorruptBatch.BackColor = System.Drawing.SystemColors.Control
        Me.btnCorruptBatch.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnCorruptBatch, "btnCorruptBatch")
        Me.btnCorruptBatch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCorruptBatch.Name = "btnCorruptBatch"
        Me.btnCorruptBatch.UseVisualStyleBackColor = False
        '
        'btnCopyBatch
        '
        Me.btnCopyBatch.BackColor = System.Drawing.SystemColors.Control
        Me.btnCopyBatch.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnCopyBatch, "btnCopyBatch")
        Me.btnCopyBatch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCopyBatch.Name = "btnCopyBatch"
        Me.btnCopyBatch.UseVisualStyleBackColor = False
        '
        'btnSelect
        '
        Me.btnSelect.BackColor = System.Drawing.SystemColors.Control
        Me.btnSelect.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnSelect, "btnSelect")
        Me.btnSelect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.UseVisualStyleBackColor = False
        '
        'btnOpenNext
        '
        Me.btnOpenNext.BackColor = System.Drawing.SystemColors.Control
        Me.btnOpenNext.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnOpenNext, "btnOpenNext")
        Me.btnOpenNext.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOpenNext.Name = "btnOpenNext"
        Me.btnOpenNext.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.cmbProcessMode)
        Me.Frame1.Controls.Add(Me.chkSetup)
        Me.Frame1.Controls.Add(Me.btnOpenSpecific)
        Me.Frame1.Controls.Add(Me.Label4)
        Me.Frame1.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Frame1, "Frame1")
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Name = "Frame1"
        Me.Frame1.TabStop = False
        '
        'cmbProcessMode
        '
        Me.cmbProcessMode.BackColor = System.Drawing.SystemColors.Window
        Me.cmbProcessMode.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbProcessMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbProcessMode, "cmbProcessMode")
        Me.cmbProcessMode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbProcessMode.Name = "cmbProcessMode"
        '
        'chkSetup
        '
        Me.chkSetup.BackColor = System.Drawing.SystemColors.Control
        Me.chkSetup.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.chkSetup, "chkSetup")
        Me.chkSetup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSetup.Name = "chkSetup"
        Me.chkSetup.UseVisualStyleBackColor = False
        '
        'btnOpenSpecific
        '
        Me.btnOpenSpecific.BackColor = System.Drawing.SystemColors.Control
        Me.btnOpenSpecific.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnOpenSpecific, "btnOpenSpecific")
        Me.btnOpenSpecific.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOpenSpecific.Name = "btnOpenSpecific"
        Me.btnOpenSpecific.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Name = "Label4"
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.btnCloseBatch)
        Me.Frame2.Controls.Add(Me.cmbState)
        Me.Frame2.Controls.Add(Me.txtErrString)
        Me.Frame2.Controls.Add(Me.txtErrNum)
        Me.Frame2.Controls.Add(Me.Label3)
        Me.Frame2.Controls.Add(Me.Label2)
        Me.Frame2.Controls.Add(Me.Label1)
        Me.Frame2.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Frame2, "Frame2")
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Name = "Frame2"
        Me.Frame2.TabStop = False
        '
        'btnCloseBatch
        '
        Me.btnCloseBatch.BackColor = System.Drawing.SystemColors.Control
        Me.btnCloseBatch.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnCloseBatch, "btnCloseBatch")
        Me.btnCloseBatch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCloseBatch.Name = "btnCloseBatch"
        Me.btnCloseBatch.UseVisualStyleBackColor = False
        '
        'cmbState
        '
        Me.cmbState.BackColor = System.Drawing.SystemColors.Window
        Me.cmbState.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbState, "cmbState")
        Me.cmbState.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbState.Name = "cmbState"
        '
        'txtErrString
        '
        Me.txtErrString.AcceptsReturn = True
        Me.txtErrString.BackColor = System.Drawing.SystemColors.Window
        Me.txtErrString.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtErrString, "txtErrString")
        Me.txtErrString.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtErrString.Name = "txtErrString"
        '
        'txtErrNum
        '
        Me.txtErrNum.AcceptsReturn = True
        Me.txtErrNum.BackColor = System.Drawing.SystemColors.Window
        Me.txtErrNum.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtErrNum, "txtErrNum")
        Me.txtErrNum.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtErrNum.Name = "txtErrNum"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Name = "Label1"
        '
        'frmGeneric
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.Frame7)
        Me.Controls.Add(Me.Frame6)
        Me.Controls.Add(Me.Frame5)
        Me.Controls.Add(Me.Frame4)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.lblProcess)
        Me.Controls.Add(Me.btnSelect)
        Me.Controls.Add(Me.btnOpenNext)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Frame2)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGeneric"
        Me.Frame7.ResumeLayout(False)
        Me.Frame7.PerformLayout()
        Me.Frame6.ResumeLayout(False)
        Me.Frame6.PerformLayout()
        Me.Frame5.ResumeLayout(False)
        Me.Frame4.ResumeLayout(False)
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.lblProcess.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
