Partial Friend Class WorkflowAgentSetup
	Inherits System.Windows.Forms.Form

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
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdHelp As System.Windows.Forms.Button
	Friend WithEvents OptManuallyValidate As System.Windows.Forms.RadioButton
	Friend WithEvents OptSkipManual As System.Windows.Forms.RadioButton
    Friend WithEvents SliderConfidence As System.Windows.Forms.TrackBar
    Friend WithEvents lblConfidence As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblConfidence = New System.Windows.Forms.Label
        Me.SliderConfidence = New System.Windows.Forms.TrackBar
        Me.OptSkipManual = New System.Windows.Forms.RadioButton
        Me.OptManuallyValidate = New System.Windows.Forms.RadioButton
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        CType(Me.SliderConfidence, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblConfidence, Me.SliderConfidence, Me.OptSkipManual, Me.OptManuallyValidate})
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(320, 144)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Validation Behavior"
        '
        'lblConfidence
        '
        Me.lblConfidence.Location = New System.Drawing.Point(110, 112)
        Me.lblConfidence.Name = "lblConfidence"
        Me.lblConfidence.Size = New System.Drawing.Size(100, 16)
        Me.lblConfidence.TabIndex = 3
        Me.lblConfidence.Text = "95%"
        Me.lblConfidence.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SliderConfidence
        '
        Me.SliderConfidence.Location = New System.Drawing.Point(8, 88)
        Me.SliderConfidence.Maximum = 100
        Me.SliderConfidence.Name = "SliderConfidence"
        Me.SliderConfidence.Size = New System.Drawing.Size(296, 45)
        Me.SliderConfidence.TabIndex = 2
        Me.SliderConfidence.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'OptSkipManual
        '
        Me.OptSkipManual.Location = New System.Drawing.Point(8, 56)
        Me.OptSkipManual.Name = "OptSkipManual"
        Me.OptSkipManual.Size = New System.Drawing.Size(304, 24)
        Me.OptSkipManual.TabIndex = 1
        Me.OptSkipManual.Text = "&Skip validation if the confidence for all fields is at least"
        '
        'OptManuallyValidate
        '
        Me.OptManuallyValidate.Location = New System.Drawing.Point(8, 24)
        Me.OptManuallyValidate.Name = "OptManuallyValidate"
        Me.OptManuallyValidate.Size = New System.Drawing.Size(256, 24)
        Me.OptManuallyValidate.TabIndex = 0
        Me.OptManuallyValidate.Text = "&Always validate"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(336, 16)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 24)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(336, 48)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdHelp
        '
        Me.cmdHelp.Location = New System.Drawing.Point(336, 80)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(72, 24)
        Me.cmdHelp.TabIndex = 3
        Me.cmdHelp.Text = "&Help"
        '
        'WorkflowAgentSetup
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(424, 166)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox1, Me.cmdHelp, Me.cmdCancel, Me.cmdOK})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WorkflowAgentSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Vaildation Workflow Properties"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.SliderConfidence, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
