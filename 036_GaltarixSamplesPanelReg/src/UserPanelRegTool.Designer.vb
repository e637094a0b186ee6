Partial Class UserPanelRegTool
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

    Private components As System.ComponentModel.IContainer

    Private WithEvents cmdRemove As System.Windows.Forms.Button
    Private WithEvents lblLocation As System.Windows.Forms.Label
    Private WithEvents lblEventText As System.Windows.Forms.Label
    Private WithEvents lblMenuText As System.Windows.Forms.Label
    Private WithEvents frmRuntimeMenus As System.Windows.Forms.GroupBox
    Private WithEvents cmdExit As System.Windows.Forms.Button
    Private WithEvents cmdSave As System.Windows.Forms.Button
    Private WithEvents chkVisible As System.Windows.Forms.CheckBox
    Private WithEvents txtInitSizeY As System.Windows.Forms.TextBox
    Private WithEvents txtInitSizeX As System.Windows.Forms.TextBox
    Private WithEvents txtMinSizeY As System.Windows.Forms.TextBox
    Private WithEvents txtMinSizeX As System.Windows.Forms.TextBox
    Private WithEvents lblInitSizeY As System.Windows.Forms.Label
    Private WithEvents lblInitSizeX As System.Windows.Forms.Label
    Private WithEvents lblMinSizeY As System.Windows.Forms.Label
    Private WithEvents lblMinSizeX As System.Windows.Forms.Label
    Private WithEvents frmOptional As System.Windows.Forms.GroupBox
    Private WithEvents txtMenuBarMenu As System.Windows.Forms.TextBox
    Private WithEvents txtPanelName As System.Windows.Forms.TextBox
    Private WithEvents txtProgID As System.Windows.Forms.TextBox
    Private WithEvents txtDisplayName As System.Windows.Forms.TextBox
    Private WithEvents lblMenuBar As System.Windows.Forms.Label
    Private WithEvents lblPanelName As System.Windows.Forms.Label
    Private WithEvents lblProgID As System.Windows.Forms.Label
    Private WithEvents lblDisplayName As System.Windows.Forms.Label
    Private WithEvents frmRequired As System.Windows.Forms.GroupBox
    Private WithEvents frmModules As System.Windows.Forms.GroupBox
    Private WithEvents chkScan As System.Windows.Forms.CheckBox
    Private WithEvents chkQC As System.Windows.Forms.CheckBox
    Private WithEvents chkValidation As System.Windows.Forms.CheckBox
    Private WithEvents chkVerification As System.Windows.Forms.CheckBox
    Private WithEvents cmbRuntimeMenu1 As System.Windows.Forms.ComboBox
    Private WithEvents cmbRuntimeMenu2 As System.Windows.Forms.ComboBox
    Private WithEvents cmbRuntimeMenu3 As System.Windows.Forms.ComboBox
    Private WithEvents cmbRuntimeMenu4 As System.Windows.Forms.ComboBox
    Private WithEvents txtEventText1 As System.Windows.Forms.TextBox
    Private WithEvents txtEventText2 As System.Windows.Forms.TextBox
    Private WithEvents txtEventText3 As System.Windows.Forms.TextBox
    Private WithEvents txtEventText4 As System.Windows.Forms.TextBox
    Private WithEvents txtMenuText1 As System.Windows.Forms.TextBox
    Private WithEvents txtMenuText2 As System.Windows.Forms.TextBox
    Private WithEvents txtMenuText3 As System.Windows.Forms.TextBox
    Private WithEvents txtMenuText4 As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdRemove = New System.Windows.Forms.Button
        Me.frmRuntimeMenus = New System.Windows.Forms.GroupBox
        Me.txtMenuText4 = New System.Windows.Forms.TextBox
        Me.txtMenuText3 = New System.Windows.Forms.TextBox
        Me.txtMenuText2 = New System.Windows.Forms.TextBox
        Me.txtMenuText1 = New System.Windows.Forms.TextBox
        Me.txtEventText4 = New System.Windows.Forms.TextBox
        Me.txtEventText3 = New System.Windows.Forms.TextBox
        Me.txtEventText2 = New System.Windows.Forms.TextBox
        Me.txtEventText1 = New System.Windows.Forms.TextBox
        Me.cmbRuntimeMenu4 = New System.Windows.Forms.ComboBox
        Me.cmbRuntimeMenu3 = New System.Windows.Forms.ComboBox
        Me.cmbRuntimeMenu2 = New System.Windows.Forms.ComboBox
        Me.cmbRuntimeMenu1 = New System.Windows.Forms.ComboBox
        Me.lblLocation = New System.Windows.Forms.Label
        Me.lblEventText = New System.Windows.Forms.Label
        Me.lblMenuText = New System.Windows.Forms.Label
        Me.cmdExit = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.frmOptional = New System.Windows.Forms.GroupBox
        Me.chkVisible = New System.Windows.Forms.CheckBox
        Me.txtInitSizeY = New System.Windows.Forms.TextBox
        Me.txtInitSizeX = New System.Windows.Forms.TextBox
        Me.txtMinSizeY = New System.Windows.Forms.TextBox
        Me.txtMinSizeX = New System.Windows.Forms.TextBox
        Me.lblInitSizeY = New System.Windows.Forms.Label
        Me.lblInitSizeX = New System.Windows.Forms.Label
        Me.lblMinSizeY = New System.Windows.Forms.Label
        Me.lblMinSizeX = New System.Windows.Forms.Label
        Me.frmRequired = New System.Windows.Forms.GroupBox
        Me.txtMenuBarMenu = New System.Windows.Forms.TextBox
        Me.txtPanelName = New System.Windows.Forms.TextBox
        Me.txtProgID = New System.Windows.Forms.TextBox
        Me.txtDisplayName = New System.Windows.Forms.TextBox
        Me.lblMenuBar = New System.Windows.Forms.Label
        Me.lblPanelName = New System.Windows.Forms.Label
        Me.lblProgID = New System.Windows.Forms.Label
        Me.lblDisplayName = New System.Windows.Forms.Label
        Me.frmModules = New System.Windows.Forms.GroupBox
        Me.chkVerification = New System.Windows.Forms.CheckBox
        Me.chkValidation = New System.Windows.Forms.CheckBox
        Me.chkQC = New System.Windows.Forms.CheckBox
        Me.chkScan = New System.Windows.Forms.CheckBox
        Me.frmRuntimeMenus.SuspendLayout()
        Me.frmOptional.SuspendLayout()
        Me.frmRequired.SuspendLayout()
        Me.frmModules.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdRemove
        '
        Me.cmdRemove.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRemove.Location = New System.Drawing.Point(391, 304)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(65, 25)
        Me.cmdRemove.TabIndex = 5
        Me.cmdRemove.Text = "Remove"
        Me.cmdRemove.UseVisualStyleBackColor = True
        '
        'frmRuntimeMenus
        '
        Me.frmRuntimeMenus.Controls.Add(Me.txtMenuText4)
        Me.frmRuntimeMenus.Controls.Add(Me.txtMenuText3)
        Me.frmRuntimeMenus.Controls.Add(Me.txtMenuText2)
        Me.frmRuntimeMenus.Controls.Add(Me.txtMenuText1)
        Me.frmRuntimeMenus.Controls.Add(Me.txtEventText4)
        Me.frmRuntimeMenus.Controls.Add(Me.txtEventText3)
        Me.frmRuntimeMenus.Controls.Add(Me.txtEventText2)
        Me.frmRuntimeMenus.Controls.Add(Me.txtEventText1)
        Me.frmRuntimeMenus.Controls.Add(Me.cmbRuntimeMenu4)
        Me.frmRuntimeMenus.Controls.Add(Me.cmbRuntimeMenu3)
        Me.frmRuntimeMenus.Controls.Add(Me.cmbRuntimeMenu2)
        Me.frmRuntimeMenus.Controls.Add(Me.cmbRuntimeMenu1)
        Me.frmRuntimeMenus.Controls.Add(Me.lblLocation)
        Me.frmRuntimeMenus.Controls.Add(Me.lblEventText)
        Me.frmRuntimeMenus.Controls.Add(Me.lblMenuText)
        Me.frmRuntimeMenus.Location = New System.Drawing.Point(7, 127)
        Me.frmRuntimeMenus.Name = "frmRuntimeMenus"
        Me.frmRuntimeMenus.Size = New System.Drawing.Size(537, 129)
        Me.frmRuntimeMenus.TabIndex = 2
        Me.frmRuntimeMenus.TabStop = False
        Me.frmRuntimeMenus.Text = "Menu (leave text blank to ignore)"
        '
        'txtMenuText4
        '
        Me.txtMenuText4.Location = New System.Drawing.Point(7, 103)
        Me.txtMenuText4.Name = "txtMenuText4"
        Me.txtMenuText4.Size = New System.Drawing.Size(209, 20)
        Me.txtMenuText4.TabIndex = 12
        Me.txtMenuText4.Text = "&Page Menu"
        '
        'txtMenuText3
        '
        Me.txtMenuText3.Location = New System.Drawing.Point(7, 79)
        Me.txtMenuText3.Name = "txtMenuText3"
        Me.txtMenuText3.Size = New System.Drawing.Size(209, 20)
        Me.txtMenuText3.TabIndex = 9
        Me.txtMenuText3.Text = "&Document Menu"
        '
        'txtMenuText2
        '
        Me.txtMenuText2.Location = New System.Drawing.Point(7, 55)
        Me.txtMenuText2.Name = "txtMenuText2"
        Me.txtMenuText2.Size = New System.Drawing.Size(209, 20)
        Me.txtMenuText2.TabIndex = 6
        Me.txtMenuText2.Text = "&Batch Menu"
        '
        'txtMenuText1
        '
        Me.txtMenuText1.Location = New System.Drawing.Point(7, 31)
        Me.txtMenuText1.Name = "txtMenuText1"
        Me.txtMenuText1.Size = New System.Drawing.Size(209, 20)
        Me.txtMenuText1.TabIndex = 3
        Me.txtMenuText1.Text = "&MenuBar Menu"
        '
        'txtEventText4
        '
        Me.txtEventText4.Location = New System.Drawing.Point(223, 103)
        Me.txtEventText4.Name = "txtEventText4"
        Me.txtEventText4.Size = New System.Drawing.Size(153, 20)
        Me.txtEventText4.TabIndex = 13
        Me.txtEventText4.Text = "Page Menu"
        '
        'txtEventText3
        '
        Me.txtEventText3.Location = New System.Drawing.Point(223, 79)
        Me.txtEventText3.Name = "txtEventText3"
        Me.txtEventText3.Size = New System.Drawing.Size(153, 20)
        Me.txtEventText3.TabIndex = 10
        Me.txtEventText3.Text = "Document Menu"
        '
        'txtEventText2
        '
        Me.txtEventText2.Location = New System.Drawing.Point(223, 55)
        Me.txtEventText2.Name = "txtEventText2"
        Me.txtEventText2.Size = New System.Drawing.Size(153, 20)
        Me.txtEventText2.TabIndex = 7
        Me.txtEventText2.Text = "Batch  Menu"
        '
        'txtEventText1
        '
        Me.txtEventText1.Location = New System.Drawing.Point(223, 31)
        Me.txtEventText1.Name = "txtEventText1"
        Me.txtEventText1.Size = New System.Drawing.Size(153, 20)
        Me.txtEventText1.TabIndex = 4
        Me.txtEventText1.Text = "Menu Bar"
        '
        'cmbRuntimeMenu4
        '
        Me.cmbRuntimeMenu4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRuntimeMenu4.Location = New System.Drawing.Point(383, 103)
        Me.cmbRuntimeMenu4.Name = "cmbRuntimeMenu4"
        Me.cmbRuntimeMenu4.Size = New System.Drawing.Size(145, 21)
        Me.cmbRuntimeMenu4.TabIndex = 14
        '
        'cmbRuntimeMenu3
        '
        Me.cmbRuntimeMenu3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRuntimeMenu3.Location = New System.Drawing.Point(383, 79)
        Me.cmbRuntimeMenu3.Name = "cmbRuntimeMenu3"
        Me.cmbRuntimeMenu3.Size = New System.Drawing.Size(145, 21)
        Me.cmbRuntimeMenu3.TabIndex = 11
        '
        'cmbRuntimeMenu2
        '
        Me.cmbRuntimeMenu2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRuntimeMenu2.Location = New System.Drawing.Point(383, 55)
        Me.cmbRuntimeMenu2.Name = "cmbRuntimeMenu2"
        Me.cmbRuntimeMenu2.Size = New System.Drawing.Size(145, 21)
        Me.cmbRuntimeMenu2.TabIndex = 8
        '
        'cmbRuntimeMenu1
        '
        Me.cmbRuntimeMenu1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRuntimeMenu1.Location = New System.Drawing.Point(383, 31)
        Me.cmbRuntimeMenu1.Name = "cmbRuntimeMenu1"
        Me.cmbRuntimeMenu1.Size = New System.Drawing.Size(145, 21)
        Me.cmbRuntimeMenu1.TabIndex = 5
        '
        'lblLocation
        '
        Me.lblLocation.AutoSize = True
        Me.lblLocation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLocation.Location = New System.Drawing.Point(383, 15)
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.Size = New System.Drawing.Size(51, 13)
        Me.lblLocation.TabIndex = 2
        Me.lblLocation.Text = "Location:"
        '
        'lblEventText
        '
        Me.lblEventText.AutoSize = True
        Me.lblEventText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEventText.Location = New System.Drawing.Point(223, 15)
        Me.lblEventText.Name = "lblEventText"
        Me.lblEventText.Size = New System.Drawing.Size(62, 13)
        Me.lblEventText.TabIndex = 1
        Me.lblEventText.Text = "Event Text:"
        '
        'lblMenuText
        '
        Me.lblMenuText.AutoSize = True
        Me.lblMenuText.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMenuText.Location = New System.Drawing.Point(7, 15)
        Me.lblMenuText.Name = "lblMenuText"
        Me.lblMenuText.Size = New System.Drawing.Size(31, 13)
        Me.lblMenuText.TabIndex = 0
        Me.lblMenuText.Text = "Text:"
        '
        'cmdExit
        '
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdExit.Location = New System.Drawing.Point(479, 271)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(65, 25)
        Me.cmdExit.TabIndex = 6
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSave.Location = New System.Drawing.Point(391, 271)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(65, 25)
        Me.cmdSave.TabIndex = 4
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'frmOptional
        '
        Me.frmOptional.Controls.Add(Me.chkVisible)
        Me.frmOptional.Controls.Add(Me.txtInitSizeY)
        Me.frmOptional.Controls.Add(Me.txtInitSizeX)
        Me.frmOptional.Controls.Add(Me.txtMinSizeY)
        Me.frmOptional.Controls.Add(Me.txtMinSizeX)
        Me.frmOptional.Controls.Add(Me.lblInitSizeY)
        Me.frmOptional.Controls.Add(Me.lblInitSizeX)
        Me.frmOptional.Controls.Add(Me.lblMinSizeY)
        Me.frmOptional.Controls.Add(Me.lblMinSizeX)
        Me.frmOptional.Location = New System.Drawing.Point(7, 263)
        Me.frmOptional.Name = "frmOptional"
        Me.frmOptional.Size = New System.Drawing.Size(377, 73)
        Me.frmOptional.TabIndex = 3
        Me.frmOptional.TabStop = False
        Me.frmOptional.Text = "Optional (leave blank to ignore)"
        '
        'chkVisible
        '
        Me.chkVisible.AutoSize = True
        Me.chkVisible.Checked = True
        Me.chkVisible.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVisible.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkVisible.Location = New System.Drawing.Point(255, 24)
        Me.chkVisible.Name = "chkVisible"
        Me.chkVisible.Size = New System.Drawing.Size(56, 17)
        Me.chkVisible.TabIndex = 8
        Me.chkVisible.Text = "&Visible"
        Me.chkVisible.UseVisualStyleBackColor = True
        '
        'txtInitSizeY
        '
        Me.txtInitSizeY.AcceptsReturn = True
        Me.txtInitSizeY.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtInitSizeY.Location = New System.Drawing.Point(191, 48)
        Me.txtInitSizeY.MaxLength = 0
        Me.txtInitSizeY.Name = "txtInitSizeY"
        Me.txtInitSizeY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtInitSizeY.Size = New System.Drawing.Size(41, 19)
        Me.txtInitSizeY.TabIndex = 7
        Me.txtInitSizeY.Text = "50"
        '
        'txtInitSizeX
        '
        Me.txtInitSizeX.AcceptsReturn = True
        Me.txtInitSizeX.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtInitSizeX.Location = New System.Drawing.Point(191, 23)
        Me.txtInitSizeX.MaxLength = 0
        Me.txtInitSizeX.Name = "txtInitSizeX"
        Me.txtInitSizeX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtInitSizeX.Size = New System.Drawing.Size(41, 19)
        Me.txtInitSizeX.TabIndex = 3
        Me.txtInitSizeX.Text = "50"
        '
        'txtMinSizeY
        '
        Me.txtMinSizeY.AcceptsReturn = True
        Me.txtMinSizeY.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMinSizeY.Location = New System.Drawing.Point(71, 47)
        Me.txtMinSizeY.MaxLength = 0
        Me.txtMinSizeY.Name = "txtMinSizeY"
        Me.txtMinSizeY.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMinSizeY.Size = New System.Drawing.Size(41, 19)
        Me.txtMinSizeY.TabIndex = 5
        Me.txtMinSizeY.Text = "50"
        '
        'txtMinSizeX
        '
        Me.txtMinSizeX.AcceptsReturn = True
        Me.txtMinSizeX.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMinSizeX.Location = New System.Drawing.Point(71, 23)
        Me.txtMinSizeX.MaxLength = 0
        Me.txtMinSizeX.Name = "txtMinSizeX"
        Me.txtMinSizeX.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMinSizeX.Size = New System.Drawing.Size(41, 19)
        Me.txtMinSizeX.TabIndex = 1
        Me.txtMinSizeX.Text = "50"
        '
        'lblInitSizeY
        '
        Me.lblInitSizeY.AutoSize = True
        Me.lblInitSizeY.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInitSizeY.Location = New System.Drawing.Point(135, 51)
        Me.lblInitSizeY.Name = "lblInitSizeY"
        Me.lblInitSizeY.Size = New System.Drawing.Size(48, 13)
        Me.lblInitSizeY.TabIndex = 6
        Me.lblInitSizeY.Text = "InitSi&zeY"
        '
        'lblInitSizeX
        '
        Me.lblInitSizeX.AutoSize = True
        Me.lblInitSizeX.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInitSizeX.Location = New System.Drawing.Point(135, 26)
        Me.lblInitSizeX.Name = "lblInitSizeX"
        Me.lblInitSizeX.Size = New System.Drawing.Size(48, 13)
        Me.lblInitSizeX.TabIndex = 2
        Me.lblInitSizeX.Text = "I&nitSizeX"
        '
        'lblMinSizeY
        '
        Me.lblMinSizeY.AutoSize = True
        Me.lblMinSizeY.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMinSizeY.Location = New System.Drawing.Point(15, 50)
        Me.lblMinSizeY.Name = "lblMinSizeY"
        Me.lblMinSizeY.Size = New System.Drawing.Size(51, 13)
        Me.lblMinSizeY.TabIndex = 4
        Me.lblMinSizeY.Text = "MinSize&Y"
        '
        'lblMinSizeX
        '
        Me.lblMinSizeX.AutoSize = True
        Me.lblMinSizeX.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMinSizeX.Location = New System.Drawing.Point(15, 26)
        Me.lblMinSizeX.Name = "lblMinSizeX"
        Me.lblMinSizeX.Size = New System.Drawing.Size(51, 13)
        Me.lblMinSizeX.TabIndex = 0
        Me.lblMinSizeX.Text = "MinSize&X"
        '
        'frmRequired
        '
        Me.frmRequired.Controls.Add(Me.txtMenuBarMenu)
        Me.frmRequired.Controls.Add(Me.txtPanelName)
        Me.frmRequired.Controls.Add(Me.txtProgID)
        Me.frmRequired.Controls.Add(Me.txtDisplayName)
        Me.frmRequired.Controls.Add(Me.lblMenuBar)
        Me.frmRequired.Controls.Add(Me.lblPanelName)
        Me.frmRequired.Controls.Add(Me.lblProgID)
        Me.frmRequired.Controls.Add(Me.lblDisplayName)
        Me.frmRequired.Location = New System.Drawing.Point(183, 7)
        Me.frmRequired.Name = "frmRequired"
        Me.frmRequired.Size = New System.Drawing.Size(361, 113)
        Me.frmRequired.TabIndex = 1
        Me.frmRequired.TabStop = False
        Me.frmRequired.Text = "Required"
        '
        'txtMenuBarMenu
        '
        Me.txtMenuBarMenu.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMenuBarMenu.Location = New System.Drawing.Point(79, 87)
        Me.txtMenuBarMenu.MaxLength = 0
        Me.txtMenuBarMenu.Name = "txtMenuBarMenu"
        Me.txtMenuBarMenu.Size = New System.Drawing.Size(273, 19)
        Me.txtMenuBarMenu.TabIndex = 7
        Me.txtMenuBarMenu.Text = "&Sample OCX"
        '
        'txtPanelName
        '
        Me.txtPanelName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPanelName.Location = New System.Drawing.Point(79, 15)
        Me.txtPanelName.MaxLength = 0
        Me.txtPanelName.Name = "txtPanelName"
        Me.txtPanelName.Size = New System.Drawing.Size(273, 19)
        Me.txtPanelName.TabIndex = 1
        Me.txtPanelName.Text = "Sample OCX"
        '
        'txtProgID
        '
        Me.txtProgID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtProgID.Location = New System.Drawing.Point(79, 63)
        Me.txtProgID.MaxLength = 0
        Me.txtProgID.Name = "txtProgID"
        Me.txtProgID.Size = New System.Drawing.Size(273, 19)
        Me.txtProgID.TabIndex = 5
        Me.txtProgID.Text = "Galtarix.SampleUserControl"
        '
        'txtDisplayName
        '
        Me.txtDisplayName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDisplayName.Location = New System.Drawing.Point(79, 39)
        Me.txtDisplayName.MaxLength = 0
        Me.txtDisplayName.Name = "txtDisplayName"
        Me.txtDisplayName.Size = New System.Drawing.Size(273, 19)
        Me.txtDisplayName.TabIndex = 3
        Me.txtDisplayName.Text = "Sample OCX Title"
        '
        'lblMenuBar
        '
        Me.lblMenuBar.AutoSize = True
        Me.lblMenuBar.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMenuBar.Location = New System.Drawing.Point(7, 90)
        Me.lblMenuBar.Name = "lblMenuBar"
        Me.lblMenuBar.Size = New System.Drawing.Size(50, 13)
        Me.lblMenuBar.TabIndex = 6
        Me.lblMenuBar.Text = "&MenuBar"
        '
        'lblPanelName
        '
        Me.lblPanelName.AutoSize = True
        Me.lblPanelName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPanelName.Location = New System.Drawing.Point(7, 18)
        Me.lblPanelName.Name = "lblPanelName"
        Me.lblPanelName.Size = New System.Drawing.Size(65, 13)
        Me.lblPanelName.TabIndex = 0
        Me.lblPanelName.Text = "Panel &Name"
        '
        'lblProgID
        '
        Me.lblProgID.AutoSize = True
        Me.lblProgID.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProgID.Location = New System.Drawing.Point(7, 66)
        Me.lblProgID.Name = "lblProgID"
        Me.lblProgID.Size = New System.Drawing.Size(40, 13)
        Me.lblProgID.TabIndex = 4
        Me.lblProgID.Text = "&ProgID"
        '
        'lblDisplayName
        '
        Me.lblDisplayName.AutoSize = True
        Me.lblDisplayName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDisplayName.Location = New System.Drawing.Point(7, 42)
        Me.lblDisplayName.Name = "lblDisplayName"
        Me.lblDisplayName.Size = New System.Drawing.Size(69, 13)
        Me.lblDisplayName.TabIndex = 2
        Me.lblDisplayName.Text = "&DisplayName"
        '
        'frmModules
        '
        Me.frmModules.Controls.Add(Me.chkVerification)
        Me.frmModules.Controls.Add(Me.chkValidation)
        Me.frmModules.Controls.Add(Me.chkQC)
        Me.frmModules.Controls.Add(Me.chkScan)
        Me.frmModules.Location = New System.Drawing.Point(7, 7)
        Me.frmModules.Name = "frmModules"
        Me.frmModules.Size = New System.Drawing.Size(169, 113)
        Me.frmModules.TabIndex = 0
        Me.frmModules.TabStop = False
        Me.frmModules.Text = "Modules"
        '
        'chkVerification
        '
        Me.chkVerification.AutoSize = True
        Me.chkVerification.Location = New System.Drawing.Point(15, 87)
        Me.chkVerification.Name = "chkVerification"
        Me.chkVerification.Size = New System.Drawing.Size(78, 17)
        Me.chkVerification.TabIndex = 3
        Me.chkVerification.Text = "&Verification"
        '
        'chkValidation
        '
        Me.chkValidation.AutoSize = True
        Me.chkValidation.Location = New System.Drawing.Point(15, 63)
        Me.chkValidation.Name = "chkValidation"
        Me.chkValidation.Size = New System.Drawing.Size(72, 17)
        Me.chkValidation.TabIndex = 2
        Me.chkValidation.Text = "Va&lidation"
        '
        'chkQC
        '
        Me.chkQC.AutoSize = True
        Me.chkQC.Location = New System.Drawing.Point(15, 39)
        Me.chkQC.Name = "chkQC"
        Me.chkQC.Size = New System.Drawing.Size(94, 17)
        Me.chkQC.TabIndex = 1
        Me.chkQC.Text = "&Quality Control"
        '
        'chkScan
        '
        Me.chkScan.AutoSize = True
        Me.chkScan.Location = New System.Drawing.Point(15, 15)
        Me.chkScan.Name = "chkScan"
        Me.chkScan.Size = New System.Drawing.Size(51, 17)
        Me.chkScan.TabIndex = 0
        Me.chkScan.Text = "&Scan"
        '
        'UserPanelRegTool
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdExit
        Me.ClientSize = New System.Drawing.Size(551, 344)
        Me.Controls.Add(Me.cmdRemove)
        Me.Controls.Add(Me.frmRuntimeMenus)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.frmOptional)
        Me.Controls.Add(Me.frmRequired)
        Me.Controls.Add(Me.frmModules)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.Name = "UserPanelRegTool"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "User Panel Registration Tool"
        Me.frmRuntimeMenus.ResumeLayout(False)
        Me.frmRuntimeMenus.PerformLayout()
        Me.frmOptional.ResumeLayout(False)
        Me.frmOptional.PerformLayout()
        Me.frmRequired.ResumeLayout(False)
        Me.frmRequired.PerformLayout()
        Me.frmModules.ResumeLayout(False)
        Me.frmModules.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
