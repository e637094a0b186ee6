<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmAscent
	Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing And Not Me.IsDisposed) Then
            m_oTimer.Dispose()

            If (Not (m_oImp Is Nothing)) Then
                m_oImp.Dispose()
            End If

            If (Not (components Is Nothing)) Then
                components.Dispose()
            End If
            clsAscentMsg.Post()
        End If
        If Not Me.InvokeRequired Then
            MyBase.Dispose(disposing)
        End If
    End Sub

    Private components As System.ComponentModel.IContainer
    Public toolTip As System.Windows.Forms.ToolTip
    Public WithEvents lblPage1 As System.Windows.Forms.Label
    Public WithEvents lblCurPage As System.Windows.Forms.Label
    Public WithEvents fileOfLabel As System.Windows.Forms.Label
    Public WithEvents lblPageTotal As System.Windows.Forms.Label
    Public WithEvents fmeBatchProgress As System.Windows.Forms.GroupBox
    Public WithEvents listLog As System.Windows.Forms.ListBox
    Public WithEvents fmeEventLog As System.Windows.Forms.GroupBox
    Public WithEvents lblBatchtag As System.Windows.Forms.Label
    Public WithEvents lblBatchClasstag As System.Windows.Forms.Label
    Public WithEvents fmeBatchInfo As System.Windows.Forms.GroupBox
    Public WithEvents mnuOpenNextBatch As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileDash1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuInterval As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOptionsDash1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuAutoScroll As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLog As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOptionsDash2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuContents As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpDash1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mainMenu As System.Windows.Forms.MenuStrip

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAscent))
        Me.toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.fmeBatchProgress = New System.Windows.Forms.GroupBox()
        Me.tlpBatchProgress = New System.Windows.Forms.TableLayoutPanel()
        Me.lblPage1 = New System.Windows.Forms.Label()
        Me.fileOfLabel = New System.Windows.Forms.Label()
        Me.lblPageTotal = New System.Windows.Forms.Label()
        Me.ApplicationStateBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblCurPage = New System.Windows.Forms.Label()
        Me.pageProgressBar = New System.Windows.Forms.ProgressBar()
        Me.listLog = New System.Windows.Forms.ListBox()
        Me.fmeEventLog = New System.Windows.Forms.GroupBox()
        Me.fmeBatchInfo = New System.Windows.Forms.GroupBox()
        Me.tlpBatchInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.lblBatchClasstag = New System.Windows.Forms.Label()
        Me.txtBatchClass = New System.Windows.Forms.TextBox()
        Me.lblBatchtag = New System.Windows.Forms.Label()
        Me.txtBatchName = New System.Windows.Forms.TextBox()
        Me.mainMenu = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenNextBatch = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileDash1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInterval = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptionsDash1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAutoScroll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptionsDash2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuContents = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpDash1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.statusBar = New System.Windows.Forms.StatusStrip()
        Me.statusLabel = New Galtarix.UnattendedModules.ToolStripStatusLabel()
        Me.statusTimerLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.fmeBatchProgress.SuspendLayout()
        Me.tlpBatchProgress.SuspendLayout()
        CType(Me.ApplicationStateBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fmeEventLog.SuspendLayout()
        Me.fmeBatchInfo.SuspendLayout()
        Me.tlpBatchInfo.SuspendLayout()
        Me.mainMenu.SuspendLayout()
        Me.statusBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'fmeBatchProgress
        '
        resources.ApplyResources(Me.fmeBatchProgress, "fmeBatchProgress")
        Me.fmeBatchProgress.Controls.Add(Me.tlpBatchProgress)
        Me.fmeBatchProgress.Controls.Add(Me.pageProgressBar)
        Me.fmeBatchProgress.Name = "fmeBatchProgress"
        Me.fmeBatchProgress.TabStop = False
        '
        'tlpBatchProgress
        '
        resources.ApplyResources(Me.tlpBatchProgress, "tlpBatchProgress")
        Me.tlpBatchProgress.Controls.Add(Me.lblPage1, 0, 0)
        Me.tlpBatchProgress.Controls.Add(Me.fileOfLabel, 2, 0)
        Me.tlpBatchProgress.Controls.Add(Me.lblPageTotal, 3, 0)
        Me.tlpBatchProgress.Controls.Add(Me.lblCurPage, 1, 0)
        Me.tlpBatchProgress.Name = "tlpBatchProgress"
        '
        'lblPage1
        '
        resources.ApplyResources(Me.lblPage1, "lblPage1")
        Me.lblPage1.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPage1.Name = "lblPage1"
        '
        'fileOfLabel
        '
        resources.ApplyResources(Me.fileOfLabel, "fileOfLabel")
        Me.fileOfLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.fileOfLabel.Name = "fileOfLabel"
        '
        'lblPageTotal
        '
        resources.ApplyResources(Me.lblPageTotal, "lblPageTotal")
        Me.lblPageTotal.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPageTotal.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ApplicationStateBindingSource, "PageTotal", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged, Nothing, "#"))
        Me.lblPageTotal.Name = "lblPageTotal"
        '
        'ApplicationStateBindingSource
        '
        Me.ApplicationStateBindingSource.DataSource = GetType(Galtarix.UnattendedModules.ApplicationState)
        '
        'lblCurPage
        '
        resources.ApplyResources(Me.lblCurPage, "lblCurPage")
        Me.lblCurPage.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCurPage.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ApplicationStateBindingSource, "PageCount", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged, Nothing, "#"))
        Me.lblCurPage.Name = "lblCurPage"
        '
        'pageProgressBar
        '
        resources.ApplyResources(Me.pageProgressBar, "pageProgressBar")
        Me.pageProgressBar.DataBindings.Add(New System.Windows.Forms.Binding("Value", Me.ApplicationStateBindingSource, "PageCount", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.pageProgressBar.DataBindings.Add(New System.Windows.Forms.Binding("Maximum", Me.ApplicationStateBindingSource, "PageTotal", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.pageProgressBar.Name = "pageProgressBar"
        '
        'listLog
        '
        resources.ApplyResources(Me.listLog, "listLog")
        Me.listLog.Cursor = System.Windows.Forms.Cursors.Default
        Me.listLog.Name = "listLog"
        '
        'fmeEventLog
        '
        resources.ApplyResources(Me.fmeEventLog, "fmeEventLog")
        Me.fmeEventLog.Controls.Add(Me.listLog)
        Me.fmeEventLog.Name = "fmeEventLog"
        Me.fmeEventLog.TabStop = False
        '
        'fmeBatchInfo
        '
        Me.fmeBatchInfo.Controls.Add(Me.tlpBatchInfo)
        resources.ApplyResources(Me.fmeBatchInfo, "fmeBatchInfo")
        Me.fmeBatchInfo.Name = "fmeBatchInfo"
        Me.fmeBatchInfo.TabStop = False
        '
        'tlpBatchInfo
        '
        resources.ApplyResources(Me.tlpBatchInfo, "tlpBatchInfo")
        Me.tlpBatchInfo.Controls.Add(Me.lblBatchClasstag, 0, 1)
        Me.tlpBatchInfo.Controls.Add(Me.txtBatchClass, 1, 1)
        Me.tlpBatchInfo.Controls.Add(Me.lblBatchtag, 0, 0)
        Me.tlpBatchInfo.Controls.Add(Me.txtBatchName, 1, 0)
        Me.tlpBatchInfo.Name = "tlpBatchInfo"
        '
        'lblBatchClasstag
        '
        resources.ApplyResources(Me.lblBatchClasstag, "lblBatchClasstag")
        Me.lblBatchClasstag.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBatchClasstag.Name = "lblBatchClasstag"
        '
        'txtBatchClass
        '
        resources.ApplyResources(Me.txtBatchClass, "txtBatchClass")
        Me.txtBatchClass.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtBatchClass.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ApplicationStateBindingSource, "BatchClass", True))
        Me.txtBatchClass.Name = "txtBatchClass"
        Me.txtBatchClass.ReadOnly = True
        Me.txtBatchClass.TabStop = False
        '
        'lblBatchtag
        '
        resources.ApplyResources(Me.lblBatchtag, "lblBatchtag")
        Me.lblBatchtag.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBatchtag.Name = "lblBatchtag"
        '
        'txtBatchName
        '
        resources.ApplyResources(Me.txtBatchName, "txtBatchName")
        Me.txtBatchName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtBatchName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ApplicationStateBindingSource, "BatchName", True))
        Me.txtBatchName.Name = "txtBatchName"
        Me.txtBatchName.ReadOnly = True
        Me.txtBatchName.TabStop = False
        '
        'mainMenu
        '
        Me.mainMenu.BackColor = System.Drawing.SystemColors.Control
        Me.mainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuOptions, Me.mnuHelp})
        resources.ApplyResources(Me.mainMenu, "mainMenu")
        Me.mainMenu.Name = "mainMenu"
        Me.mainMenu.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenNextBatch, Me.mnuFileDash1, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        resources.ApplyResources(Me.mnuFile, "mnuFile")
        '
        'mnuOpenNextBatch
        '
        Me.mnuOpenNextBatch.Name = "mnuOpenNextBatch"
        resources.ApplyResources(Me.mnuOpenNextBatch, "mnuOpenNextBatch")
        '
        'mnuFileDash1
        '
        Me.mnuFileDash1.Name = "mnuFileDash1"
        resources.ApplyResources(Me.mnuFileDash1, "mnuFileDash1")
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        resources.ApplyResources(Me.mnuExit, "mnuExit")
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuInterval, Me.mnuOptionsDash1, Me.mnuLog, Me.mnuOptionsDash2})
        Me.mnuOptions.Name = "mnuOptions"
        resources.ApplyResources(Me.mnuOptions, "mnuOptions")
        '
        'mnuInterval
        '
        Me.mnuInterval.Name = "mnuInterval"
        resources.ApplyResources(Me.mnuInterval, "mnuInterval")
        '
        'mnuOptionsDash1
        '
        Me.mnuOptionsDash1.Name = "mnuOptionsDash1"
        resources.ApplyResources(Me.mnuOptionsDash1, "mnuOptionsDash1")
        '
        'mnuLog
        '
        Me.mnuLog.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAutoScroll})
        Me.mnuLog.Name = "mnuLog"
        resources.ApplyResources(Me.mnuLog, "mnuLog")
        '
        'mnuAutoScroll
        '
        Me.mnuAutoScroll.CheckOnClick = True
        Me.mnuAutoScroll.Name = "mnuAutoScroll"
        resources.ApplyResources(Me.mnuAutoScroll, "mnuAutoScroll")
        '
        'mnuOptionsDash2
        '
        Me.mnuOptionsDash2.Name = "mnuOptionsDash2"
        resources.ApplyResources(Me.mnuOptionsDash2, "mnuOptionsDash2")
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuContents, Me.mnuHelpDash1, Me.mnuAbout})
        Me.mnuHelp.Name = "mnuHelp"
        resources.ApplyResources(Me.mnuHelp, "mnuHelp")
        '
        'mnuContents
        '
        Me.mnuContents.Name = "mnuContents"
        resources.ApplyResources(Me.mnuContents, "mnuContents")
        '
        'mnuHelpDash1
        '
        Me.mnuHelpDash1.Name = "mnuHelpDash1"
        resources.ApplyResources(Me.mnuHelpDash1, "mnuHelpDash1")
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        resources.ApplyResources(Me.mnuAbout, "mnuAbout")
        '
        'statusBar
        '
        resources.ApplyResources(Me.statusBar, "statusBar")
        Me.statusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusLabel, Me.statusTimerLabel})
        Me.statusBar.Name = "statusBar"
        '
        'statusLabel
        '
        Me.statusLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.statusLabel.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.statusLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.statusLabel.Margin = New System.Windows.Forms.Padding(3, 3, 0, 2)
        Me.statusLabel.Name = "statusLabel"
        Me.statusLabel.Padding = New System.Windows.Forms.Padding(3)
        resources.ApplyResources(Me.statusLabel, "statusLabel")
        Me.statusLabel.Spring = True
        '
        'statusTimerLabel
        '
        Me.statusTimerLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.statusTimerLabel.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.statusTimerLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.statusTimerLabel.Name = "statusTimerLabel"
        Me.statusTimerLabel.Padding = New System.Windows.Forms.Padding(3)
        resources.ApplyResources(Me.statusTimerLabel, "statusTimerLabel")
        '
        'frmAscent
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.statusBar)
        Me.Controls.Add(Me.fmeBatchProgress)
        Me.Controls.Add(Me.fmeEventLog)
        Me.Controls.Add(Me.fmeBatchInfo)
        Me.Controls.Add(Me.mainMenu)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.KeyPreview = True
        Me.Name = "frmAscent"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.fmeBatchProgress.ResumeLayout(False)
        Me.tlpBatchProgress.ResumeLayout(False)
        Me.tlpBatchProgress.PerformLayout()
        CType(Me.ApplicationStateBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fmeEventLog.ResumeLayout(False)
        Me.fmeBatchInfo.ResumeLayout(False)
        Me.tlpBatchInfo.ResumeLayout(False)
        Me.tlpBatchInfo.PerformLayout()
        Me.mainMenu.ResumeLayout(False)
        Me.mainMenu.PerformLayout()
        Me.statusBar.ResumeLayout(False)
        Me.statusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents pageProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents statusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents statusLabel As Galtarix.UnattendedModules.ToolStripStatusLabel
    Friend WithEvents statusTimerLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ApplicationStateBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents txtBatchName As System.Windows.Forms.TextBox
    Friend WithEvents txtBatchClass As System.Windows.Forms.TextBox
    Friend WithEvents tlpBatchInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpBatchProgress As System.Windows.Forms.TableLayoutPanel
End Class
