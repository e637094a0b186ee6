<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelect
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        TopMost = True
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
    Public toolTip As System.Windows.Forms.ToolTip

    Public WithEvents btnOK As System.Windows.Forms.Button
    Public WithEvents chkSkipOption As System.Windows.Forms.CheckBox
    Public WithEvents txtNotice As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelect))
        Me.toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnOK = New System.Windows.Forms.Button()
        Me.chkSkipOption = New System.Windows.Forms.CheckBox()
        Me.txtNotice = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'chkSkipOption
        '
        Me.chkSkipOption.BackColor = System.Drawing.SystemColors.Control
        Me.chkSkipOption.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.chkSkipOption, "chkSkipOption")
        Me.chkSkipOption.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSkipOption.Name = "chkSkipOption"
        Me.chkSkipOption.UseVisualStyleBackColor = True
        '
        'txtNotice
        '
        Me.txtNotice.BackColor = System.Drawing.SystemColors.Control
        Me.txtNotice.Cursor = System.Windows.Forms.Cursors.Default
        Me.txtNotice.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.txtNotice.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.txtNotice, "txtNotice")
        Me.txtNotice.Name = "txtNotice"
        '
        'frmSelect
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = False
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chkSkipOption)
        Me.Controls.Add(Me.txtNotice)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelect"
        Me.ShowIcon = False
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
