<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNonImageFiles
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents lvNonimageFiles As System.Windows.Forms.ListView
	Public WithEvents cmdClose As System.Windows.Forms.Button

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager
		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		resources = New System.ComponentModel.ComponentResourceManager(GetType(frmNonImageFiles))
		Me.cmdClose = New System.Windows.Forms.Button
		Me.lvNonimageFiles = New System.Windows.Forms.ListView
		Me.SuspendLayout()
		'
		'cmdClose
		'
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		resources.ApplyResources(Me.cmdClose, "cmdClose")
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.UseVisualStyleBackColor = False
		'
		'lvNonimageFiles
		'
		resources.ApplyResources(Me.lvNonimageFiles, "lvNonimageFiles")
		Me.lvNonimageFiles.FullRowSelect = True
		Me.lvNonimageFiles.HideSelection = False
		Me.lvNonimageFiles.Name = "lvNonimageFiles"
		Me.lvNonimageFiles.UseCompatibleStateImageBehavior = False
		Me.lvNonimageFiles.View = System.Windows.Forms.View.List
		'
		'frmNonImageFiles
		'
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdClose
		Me.Controls.Add(Me.lvNonimageFiles)
		Me.Controls.Add(Me.cmdClose)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmNonImageFiles"
		Me.ShowInTaskbar = False
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
