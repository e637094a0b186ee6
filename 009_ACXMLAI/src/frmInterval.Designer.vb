<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInterval
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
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
    Public WithEvents cmdHelp As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents lblInterval As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInterval))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmdHelp = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.lblInterval = New System.Windows.Forms.Label
		Me.intervalUpDown = New System.Windows.Forms.NumericUpDown
		Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
		Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
		CType(Me.intervalUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.TableLayoutPanel1.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdHelp
		'
		Me.cmdHelp.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.cmdHelp, "cmdHelp")
		Me.cmdHelp.Name = "cmdHelp"
		Me.cmdHelp.UseVisualStyleBackColor = True
		'
		'cmdCancel
		'
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		resources.ApplyResources(Me.cmdCancel, "cmdCancel")
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.UseVisualStyleBackColor = True
		'
		'cmdOK
		'
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
		resources.ApplyResources(Me.cmdOK, "cmdOK")
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.UseVisualStyleBackColor = True
		'
		'lblInterval
		'
		resources.ApplyResources(Me.lblInterval, "lblInterval")
		Me.lblInterval.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInterval.Name = "lblInterval"
		Me.HelpProvider1.SetShowHelp(Me.lblInterval, CType(resources.GetObject("lblInterval.ShowHelp"), Boolean))
		'
		'intervalUpDown
		'
		resources.ApplyResources(Me.intervalUpDown, "intervalUpDown")
		Me.intervalUpDown.Maximum = New Decimal(New Integer() {86400, 0, 0, 0})
		Me.intervalUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.intervalUpDown.Name = "intervalUpDown"
		Me.intervalUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'TableLayoutPanel1
		'
		resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
		Me.TableLayoutPanel1.Controls.Add(Me.intervalUpDown, 1, 0)
		Me.TableLayoutPanel1.Controls.Add(Me.lblInterval, 0, 0)
		Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
		'
		'frmInterval
		'
		Me.AcceptButton = Me.cmdOK
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.cmdCancel
		Me.Controls.Add(Me.TableLayoutPanel1)
		Me.Controls.Add(Me.cmdHelp)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmInterval"
		Me.ShowInTaskbar = False
		CType(Me.intervalUpDown, System.ComponentModel.ISupportInitialize).EndInit()
		Me.TableLayoutPanel1.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents intervalUpDown As System.Windows.Forms.NumericUpDown
	Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
	Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
#End Region 
End Class
