Partial Public Class SmpSetUp
    Inherits System.Windows.Forms.UserControl

#Region "Windows Form Designer generated code "
    'UserControl overrides dispose to clean up the component list.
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
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdRefreshFolderClasses As System.Windows.Forms.Button
    Friend WithEvents txtFolderClasses As System.Windows.Forms.TextBox
    Friend WithEvents txtBatchClasses As System.Windows.Forms.TextBox
    Friend WithEvents cmdRefreshBatchClasses As System.Windows.Forms.Button
    Friend WithEvents cmdRefreshFieldTypes As System.Windows.Forms.Button
    Friend WithEvents cmdRefreshDocumentClasses As System.Windows.Forms.Button
    Friend WithEvents txtFieldTypes As System.Windows.Forms.TextBox
    Friend WithEvents txtDocumentClasses As System.Windows.Forms.TextBox
    Friend WithEvents lblFolderClasses As System.Windows.Forms.Label
    Friend WithEvents lblBatchClasses As System.Windows.Forms.Label
    Friend WithEvents lblFieldTypes As System.Windows.Forms.Label
    Friend WithEvents lblDocumentClasses As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SmpSetUp))
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.ToolTip1.Active = True
        Me.cmdRefreshFolderClasses = New System.Windows.Forms.Button
        Me.txtFolderClasses = New System.Windows.Forms.TextBox
        Me.txtBatchClasses = New System.Windows.Forms.TextBox
        Me.cmdRefreshBatchClasses = New System.Windows.Forms.Button
        Me.cmdRefreshFieldTypes = New System.Windows.Forms.Button
        Me.cmdRefreshDocumentClasses = New System.Windows.Forms.Button
        Me.txtFieldTypes = New System.Windows.Forms.TextBox
        Me.txtDocumentClasses = New System.Windows.Forms.TextBox
        Me.lblFolderClasses = New System.Windows.Forms.Label
        Me.lblBatchClasses = New System.Windows.Forms.Label
        Me.lblFieldTypes = New System.Windows.Forms.Label
        Me.lblDocumentClasses = New System.Windows.Forms.Label
        Me.ClientSize = New System.Drawing.Size(565, 344)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SmpSetUp"
        Me.cmdRefreshFolderClasses.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdRefreshFolderClasses.Text = "Refresh"
        Me.cmdRefreshFolderClasses.Size = New System.Drawing.Size(81, 21)
        Me.cmdRefreshFolderClasses.Location = New System.Drawing.Point(303, 312)
        Me.cmdRefreshFolderClasses.TabIndex = 11
        Me.cmdRefreshFolderClasses.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefreshFolderClasses.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshFolderClasses.CausesValidation = True
        Me.cmdRefreshFolderClasses.Enabled = True
        Me.cmdRefreshFolderClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshFolderClasses.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRefreshFolderClasses.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRefreshFolderClasses.TabStop = True
        Me.cmdRefreshFolderClasses.Name = "cmdRefreshFolderClasses"
        Me.txtFolderClasses.AutoSize = False
        Me.txtFolderClasses.BackColor = System.Drawing.SystemColors.Menu
        Me.txtFolderClasses.Enabled = False
        Me.txtFolderClasses.Size = New System.Drawing.Size(127, 273)
        Me.txtFolderClasses.Location = New System.Drawing.Point(280, 28)
        Me.txtFolderClasses.Multiline = True
        Me.txtFolderClasses.TabIndex = 10
        Me.txtFolderClasses.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderClasses.AcceptsReturn = True
        Me.txtFolderClasses.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtFolderClasses.CausesValidation = True
        Me.txtFolderClasses.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderClasses.HideSelection = True
        Me.txtFolderClasses.ReadOnly = False
        Me.txtFolderClasses.MaxLength = 0
        Me.txtFolderClasses.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderClasses.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderClasses.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtFolderClasses.TabStop = True
        Me.txtFolderClasses.Visible = True
        Me.txtFolderClasses.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtFolderClasses.Name = "txtFolderClasses"
        Me.txtBatchClasses.AutoSize = False
        Me.txtBatchClasses.BackColor = System.Drawing.SystemColors.Menu
        Me.txtBatchClasses.Enabled = False
        Me.txtBatchClasses.Size = New System.Drawing.Size(127, 273)
        Me.txtBatchClasses.Location = New System.Drawing.Point(6, 28)
        Me.txtBatchClasses.Multiline = True
        Me.txtBatchClasses.TabIndex = 7
        Me.txtBatchClasses.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBatchClasses.AcceptsReturn = True
        Me.txtBatchClasses.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtBatchClasses.CausesValidation = True
        Me.txtBatchClasses.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBatchClasses.HideSelection = True
        Me.txtBatchClasses.ReadOnly = False
        Me.txtBatchClasses.MaxLength = 0
        Me.txtBatchClasses.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtBatchClasses.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtBatchClasses.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtBatchClasses.TabStop = True
        Me.txtBatchClasses.Visible = True
        Me.txtBatchClasses.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtBatchClasses.Name = "txtBatchClasses"
        Me.cmdRefreshBatchClasses.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdRefreshBatchClasses.Text = "Refresh"
        Me.cmdRefreshBatchClasses.Size = New System.Drawing.Size(81, 21)
        Me.cmdRefreshBatchClasses.Location = New System.Drawing.Point(29, 312)
        Me.cmdRefreshBatchClasses.TabIndex = 6
        Me.cmdRefreshBatchClasses.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefreshBatchClasses.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshBatchClasses.CausesValidation = True
        Me.cmdRefreshBatchClasses.Enabled = True
        Me.cmdRefreshBatchClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshBatchClasses.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRefreshBatchClasses.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRefreshBatchClasses.TabStop = True
        Me.cmdRefreshBatchClasses.Name = "cmdRefreshBatchClasses"
        Me.cmdRefreshFieldTypes.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdRefreshFieldTypes.Text = "Refresh"
        Me.cmdRefreshFieldTypes.Size = New System.Drawing.Size(81, 21)
        Me.cmdRefreshFieldTypes.Location = New System.Drawing.Point(439, 312)
        Me.cmdRefreshFieldTypes.TabIndex = 5
        Me.cmdRefreshFieldTypes.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefreshFieldTypes.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshFieldTypes.CausesValidation = True
        Me.cmdRefreshFieldTypes.Enabled = True
        Me.cmdRefreshFieldTypes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshFieldTypes.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRefreshFieldTypes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRefreshFieldTypes.TabStop = True
        Me.cmdRefreshFieldTypes.Name = "cmdRefreshFieldTypes"
        Me.cmdRefreshDocumentClasses.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdRefreshDocumentClasses.Text = "Refresh"
        Me.cmdRefreshDocumentClasses.Size = New System.Drawing.Size(81, 21)
        Me.cmdRefreshDocumentClasses.Location = New System.Drawing.Point(166, 312)
        Me.cmdRefreshDocumentClasses.TabIndex = 4
        Me.cmdRefreshDocumentClasses.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRefreshDocumentClasses.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshDocumentClasses.CausesValidation = True
        Me.cmdRefreshDocumentClasses.Enabled = True
        Me.cmdRefreshDocumentClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshDocumentClasses.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRefreshDocumentClasses.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRefreshDocumentClasses.TabStop = True
        Me.cmdRefreshDocumentClasses.Name = "cmdRefreshDocumentClasses"
        Me.txtFieldTypes.AutoSize = False
        Me.txtFieldTypes.BackColor = System.Drawing.SystemColors.Menu
        Me.txtFieldTypes.Enabled = False
        Me.txtFieldTypes.Size = New System.Drawing.Size(127, 273)
        Me.txtFieldTypes.Location = New System.Drawing.Point(416, 28)
        Me.txtFieldTypes.Multiline = True
        Me.txtFieldTypes.TabIndex = 3
        Me.txtFieldTypes.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFieldTypes.AcceptsReturn = True
        Me.txtFieldTypes.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtFieldTypes.CausesValidation = True
        Me.txtFieldTypes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFieldTypes.HideSelection = True
        Me.txtFieldTypes.ReadOnly = False
        Me.txtFieldTypes.MaxLength = 0
        Me.txtFieldTypes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFieldTypes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFieldTypes.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtFieldTypes.TabStop = True
        Me.txtFieldTypes.Visible = True
        Me.txtFieldTypes.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtFieldTypes.Name = "txtFieldTypes"
        Me.txtDocumentClasses.AutoSize = False
        Me.txtDocumentClasses.BackColor = System.Drawing.SystemColors.Menu
        Me.txtDocumentClasses.Enabled = False
        Me.txtDocumentClasses.Size = New System.Drawing.Size(127, 273)
        Me.txtDocumentClasses.Location = New System.Drawing.Point(143, 28)
        Me.txtDocumentClasses.Multiline = True
        Me.txtDocumentClasses.TabIndex = 0
        Me.txtDocumentClasses.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDocumentClasses.AcceptsReturn = True
        Me.txtDocumentClasses.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtDocumentClasses.CausesValidation = True
        Me.txtDocumentClasses.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDocumentClasses.HideSelection = True
        Me.txtDocumentClasses.ReadOnly = False
        Me.txtDocumentClasses.MaxLength = 0
        Me.txtDocumentClasses.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDocumentClasses.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDocumentClasses.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtDocumentClasses.TabStop = True
        Me.txtDocumentClasses.Visible = True
        Me.txtDocumentClasses.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtDocumentClasses.Name = "txtDocumentClasses"
        Me.lblFolderClasses.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblFolderClasses.Text = "Folder Classes"
        Me.lblFolderClasses.Size = New System.Drawing.Size(127, 18)
        Me.lblFolderClasses.Location = New System.Drawing.Point(280, 8)
        Me.lblFolderClasses.TabIndex = 9
        Me.lblFolderClasses.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFolderClasses.BackColor = System.Drawing.SystemColors.Control
        Me.lblFolderClasses.Enabled = True
        Me.lblFolderClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFolderClasses.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFolderClasses.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFolderClasses.UseMnemonic = True
        Me.lblFolderClasses.Visible = True
        Me.lblFolderClasses.AutoSize = False
        Me.lblFolderClasses.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFolderClasses.Name = "lblFolderClasses"
        Me.lblBatchClasses.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblBatchClasses.Text = "Batch Classes"
        Me.lblBatchClasses.Size = New System.Drawing.Size(127, 18)
        Me.lblBatchClasses.Location = New System.Drawing.Point(6, 8)
        Me.lblBatchClasses.TabIndex = 8
        Me.lblBatchClasses.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBatchClasses.BackColor = System.Drawing.SystemColors.Control
        Me.lblBatchClasses.Enabled = True
        Me.lblBatchClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBatchClasses.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBatchClasses.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBatchClasses.UseMnemonic = True
        Me.lblBatchClasses.Visible = True
        Me.lblBatchClasses.AutoSize = False
        Me.lblBatchClasses.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblBatchClasses.Name = "lblBatchClasses"
        Me.lblFieldTypes.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblFieldTypes.Text = "Field Types"
        Me.lblFieldTypes.Size = New System.Drawing.Size(127, 18)
        Me.lblFieldTypes.Location = New System.Drawing.Point(416, 8)
        Me.lblFieldTypes.TabIndex = 2
        Me.lblFieldTypes.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFieldTypes.BackColor = System.Drawing.SystemColors.Control
        Me.lblFieldTypes.Enabled = True
        Me.lblFieldTypes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFieldTypes.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFieldTypes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFieldTypes.UseMnemonic = True
        Me.lblFieldTypes.Visible = True
        Me.lblFieldTypes.AutoSize = False
        Me.lblFieldTypes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFieldTypes.Name = "lblFieldTypes"
        Me.lblDocumentClasses.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblDocumentClasses.Text = "Document Classes"
        Me.lblDocumentClasses.Size = New System.Drawing.Size(127, 18)
        Me.lblDocumentClasses.Location = New System.Drawing.Point(143, 8)
        Me.lblDocumentClasses.TabIndex = 1
        Me.lblDocumentClasses.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDocumentClasses.BackColor = System.Drawing.SystemColors.Control
        Me.lblDocumentClasses.Enabled = True
        Me.lblDocumentClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDocumentClasses.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDocumentClasses.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDocumentClasses.UseMnemonic = True
        Me.lblDocumentClasses.Visible = True
        Me.lblDocumentClasses.AutoSize = False
        Me.lblDocumentClasses.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblDocumentClasses.Name = "lblDocumentClasses"
        Me.Controls.Add(cmdRefreshFolderClasses)
        Me.Controls.Add(txtFolderClasses)
        Me.Controls.Add(txtBatchClasses)
        Me.Controls.Add(cmdRefreshBatchClasses)
        Me.Controls.Add(cmdRefreshFieldTypes)
        Me.Controls.Add(cmdRefreshDocumentClasses)
        Me.Controls.Add(txtFieldTypes)
        Me.Controls.Add(txtDocumentClasses)
        Me.Controls.Add(lblFolderClasses)
        Me.Controls.Add(lblBatchClasses)
        Me.Controls.Add(lblFieldTypes)
        Me.Controls.Add(lblDocumentClasses)
    End Sub
#End Region

End Class
