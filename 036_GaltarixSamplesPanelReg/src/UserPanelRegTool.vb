' Writes and removes HKEY_LOCAL_MACHINE registry entries that register a user panel for up to four
' capture modules. Save and Remove first check which module boxes are ticked. For each ticked
' module, in a fixed order, they look up the module's subkey segment in the embedded resources and
' call CreateKeys or DeleteKeys, stopping at the first failure. CreateKeys writes the panel's name
' values and size DWORDs through SetDWORDValue, then calls AddMenus. AddMenus writes the runtime
' menu rows through AddMenu and shares a by-reference flag with it that decides whether the
' MenuBar caption is written. All values are read from the form's controls at click time.
Partial Friend Class UserPanelRegTool

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Rebuilt on every Save or Remove click from the executing assembly, so it holds a usable
    ''' manager only after one of those handlers has run.
    ''' </summary>
    Private m_RM As Resources.ResourceManager

    ''' <summary>
    ''' Base name of the embedded resource set; the string looked up under each key below becomes
    ''' the module segment of the panel's registry path.
    ''' </summary>
    Private Const RESOURCE_NAME As String = "ProjectResources"

    ''' <summary>
    ''' These are resource keys, not registry paths. The validation checkbox maps to KEY_INDEX, not
    ''' to a key of its own name.
    ''' </summary>
    Private Const KEY_SCAN As String = "MODULE_SCAN"
    Private Const KEY_INDEX As String = "MODULE_INDEX"
    Private Const KEY_VERIFY As String = "MODULE_VERIFY"
    Private Const KEY_QC As String = "MODULE_QC"

    ''' <summary>
    ''' Each of the four runtime menu rows gets the same four placement choices, and row n defaults
    ''' to the nth choice, so rows 1 to 4 start as MenuBar, Batch, Document and Page.
    ''' </summary>
    Private Sub UserPanelRegTool_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        'default menu options

        cmbRuntimeMenu1.Items.Add("MenuBar")
        cmbRuntimeMenu1.Items.Add("Batch")
        cmbRuntimeMenu1.Items.Add("Document")
        cmbRuntimeMenu1.Items.Add("Page")
        cmbRuntimeMenu1.Text = "MenuBar"

        cmbRuntimeMenu2.Items.Add("MenuBar")
        cmbRuntimeMenu2.Items.Add("Batch")
        cmbRuntimeMenu2.Items.Add("Document")
        cmbRuntimeMenu2.Items.Add("Page")
        cmbRuntimeMenu2.Text = "Batch"

        cmbRuntimeMenu3.Items.Add("MenuBar")
        cmbRuntimeMenu3.Items.Add("Batch")
        cmbRuntimeMenu3.Items.Add("Document")
        cmbRuntimeMenu3.Items.Add("Page")
        cmbRuntimeMenu3.Text = "Document"

        cmbRuntimeMenu4.Items.Add("MenuBar")
        cmbRuntimeMenu4.Items.Add("Batch")
        cmbRuntimeMenu4.Items.Add("Document")
        cmbRuntimeMenu4.Items.Add("Page")
        cmbRuntimeMenu4.Text = "Page"

    End Sub

    ''' <summary>
    ''' Registers the panel for each ticked module in the order scan, QC, validation, verification.
    ''' A failed module ends the click, so later modules are not written, while modules already
    ''' written stay in the registry.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click

        Try
            'Make sure at least one module is selected
            If chkScan.CheckState = CheckState.Unchecked And _
                chkQC.CheckState = CheckState.Unchecked And _
                chkValidation.CheckState = CheckState.Unchecked And _
                chkVerification.CheckState = CheckState.Unchecked Then

                MsgBox("Check at least one module.")
                Exit Sub
            End If

            'Validate data
            If txtPanelName.Text = "" Or txtDisplayName.Text = "" Or _
                txtProgID.Text = "" Or txtMenuBarMenu.Text = "" Then

                MsgBox("Required field(s) missing.")
                Exit Sub
            End If

            Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            m_RM = New System.Resources.ResourceManager(RESOURCE_NAME, asm)

            Dim strKey As String

            ' CheckState converts to Boolean here: Unchecked (0) is False, while Checked (1) and
            ' Indeterminate (2) are both True.
            If chkScan.CheckState Then

                strKey = m_RM.GetString(KEY_SCAN)

                If Not CreateKeys(strKey) Then
                    Exit Sub
                End If
            End If

            If chkQC.CheckState Then

                strKey = m_RM.GetString(KEY_QC)

                If Not CreateKeys(strKey) Then
                    Exit Sub
                End If
            End If

            If chkValidation.CheckState Then

                strKey = m_RM.GetString(KEY_INDEX)

                If Not CreateKeys(strKey) Then
                    Exit Sub
                End If
            End If

            If chkVerification.CheckState Then

                strKey = m_RM.GetString(KEY_VERIFY)

                If Not CreateKeys(strKey) Then
                    Exit Sub
                End If
            End If

            'If we got here we should have succeded
            MsgBox("The OCX Panel was added successfully.")
        Catch ex As Exception
            MsgBox("Unexpected error in cmdSaveError. " & ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Mirrors cmdSave_Click but checks only that a module is ticked, since deleting needs nothing
    ''' but the key path; the first module whose key cannot be deleted ends the click.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click

        Try
            'Validate data
            If chkScan.CheckState = CheckState.Unchecked And _
                chkQC.CheckState = CheckState.Unchecked And _
                chkValidation.CheckState = CheckState.Unchecked And _
                chkVerification.CheckState = CheckState.Unchecked Then

                MsgBox("Check at least one module.")
                Exit Sub
            End If

            Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            m_RM = New System.Resources.ResourceManager(RESOURCE_NAME, asm)

            Dim strKey As String

            If chkScan.CheckState Then

                strKey = m_RM.GetString(KEY_SCAN)

                If Not DeleteKeys(strKey) Then
                    Exit Sub
                End If
            End If

            If chkQC.CheckState Then

                strKey = m_RM.GetString(KEY_QC)

                If Not DeleteKeys(strKey) Then
                    Exit Sub
                End If
            End If

            If chkValidation.CheckState Then

                strKey = m_RM.GetString(KEY_INDEX)

                If Not DeleteKeys(strKey) Then
                    Exit Sub
                End If
            End If

            If chkVerification.CheckState Then

                strKey = m_RM.GetString(KEY_VERIFY)

                If Not DeleteKeys(strKey) Then
                    Exit Sub
                End If
            End If

            'If we got here we should have succeded
            MsgBox("The OCX Panel was removed successfully.")
        Catch ex As Exception
            MsgBox("Unexpected error in cmdRemoveError. " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Builds the panel key from the module segment and the panel name, for example segment X and
    ''' panel Foo give the fixed product path, then X\User Panels\Foo. The key is created if absent
    ''' and then receives the names, sizes, the Visible flag and the menus. Any exception is
    ''' reported here and rethrown, so cmdSave_Click's handler reports it a second time.
    ''' </summary>
    Private Function CreateKeys(ByRef strKey As String) As Boolean
        Dim regKey As Microsoft.Win32.RegistryKey = Nothing
        CreateKeys = True

        Try
            'Create the plugin key

            Dim strAppKey As String = _
                "Software\Galtarix Image Products\Ascent Capture\3.0\" & _
                            strKey & "\User Panels\" & _
                            txtPanelName.Text

            regKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(strAppKey)
            regKey.SetValue("DisplayName", txtDisplayName.Text)
            regKey.SetValue("ProgID", txtProgID.Text)

            ' Sizes are checked in the order MinSizeX, MinSizeY, InitSizeX, InitSizeY. A bad one
            ' focuses its box and returns False before later sizes and menus are written, and the
            ' values already set remain on the key.
            If Not SetDWORDValue(regKey, "MinSizeX", txtMinSizeX.Text) Then
                txtMinSizeX.Focus()
                CreateKeys = False
                Return CreateKeys
            End If

            If Not SetDWORDValue(regKey, "MinSizeY", txtMinSizeY.Text) Then
                txtMinSizeY.Focus()
                CreateKeys = False
                Return CreateKeys
            End If

            If Not SetDWORDValue(regKey, "InitSizeX", txtInitSizeX.Text) Then
                txtInitSizeX.Focus()
                CreateKeys = False
                Return CreateKeys
            End If

            If Not SetDWORDValue(regKey, "InitSizeY", txtInitSizeY.Text) Then
                txtInitSizeY.Focus()
                CreateKeys = False
                Return CreateKeys
            End If

            ' The check state is stored as 0, 1 or 2, by turning its integer into text that
            ' SetDWORDValue parses back.
            SetDWORDValue(regKey, "Visible", Convert.ToString(CInt(chkVisible.CheckState)))
            AddMenus(strAppKey)

        Catch ex As Exception
            MsgBox("Error creating " & strKey & ". " & ex.Message)
            CreateKeys = False
            Throw

        Finally
            ' Closes the panel key whether the writes finished, returned early or threw.
            If Not regKey Is Nothing Then
                regKey.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Removes this panel's key and everything below it from the module's User Panels.
    ''' </summary>
    Private Function DeleteKeys(ByRef strKey As String) As Boolean
        DeleteKeys = True

        Try

            Dim strAppKey As String = "Software\Galtarix Image Products\Ascent Capture\3.0\" & _
               strKey & "\User Panels\" & txtPanelName.Text

            ' DeleteSubKeyTree throws if the key is absent. Removing a panel that was never
            ' registered for a ticked module therefore reports an error, returns False and stops
            ' the remaining modules.
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(strAppKey)

        Catch ex As Exception
            MsgBox("Error deleting " & strKey & ". " & ex.Message)
            DeleteKeys = False
        End Try

    End Function

    ''' <summary>
    ''' Writes the four menu rows in order, passing bAddMenuBarText by reference so that any row
    ''' placed on MenuBar turns it on. Errors are shown and then rethrown as a new exception
    ''' carrying only the message, which CreateKeys reports again.
    ''' </summary>
    Private Sub AddMenus(ByRef strAppKey As String)
        Dim regKey As Microsoft.Win32.RegistryKey = Nothing
        Dim bAddMenuBarText As Boolean = False
        Try
            'add runtime menu values
            AddMenu(regKey, strAppKey, txtMenuText1, txtEventText1, cmbRuntimeMenu1, bAddMenuBarText)
            AddMenu(regKey, strAppKey, txtMenuText2, txtEventText2, cmbRuntimeMenu2, bAddMenuBarText)
            AddMenu(regKey, strAppKey, txtMenuText3, txtEventText3, cmbRuntimeMenu3, bAddMenuBarText)
            AddMenu(regKey, strAppKey, txtMenuText4, txtEventText4, cmbRuntimeMenu4, bAddMenuBarText)

            ' For example, row 1 on MenuBar with text Open and event OnOpen writes
            ' Menus\MenuBar\OnOpen with Text Open. This block then sets Text on the Menus\MenuBar
            ' key itself to the MenuBar caption.
            If bAddMenuBarText And txtMenuBarMenu.Text <> "" Then

                'Add main txtMenuBarMenu
                Dim strMenusList As String = _
                    strAppKey & "\Menus\MenuBar"
                regKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(strMenusList)
                regKey.SetValue("Text", txtMenuBarMenu.Text)
            End If

        Catch ex As Exception
            MsgBox("Error creating " & strAppKey & ". " & ex.Message)
            Throw New Exception(ex.Message)

        Finally
            If Not regKey Is Nothing Then
                regKey.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Skips a row unless both its menu text and its event text are filled in. The key path is
    ''' placement then event name, so two rows with the same placement and event write the same key
    ''' and the later row's text wins. The MenuBar warning shows only while the flag is still False,
    ''' so it appears at most once per save.
    ''' </summary>
    Private Sub AddMenu(ByVal regKey As Microsoft.Win32.RegistryKey, ByRef strAppKey As String, ByVal txtMenuText As TextBox, ByVal txtEventText As TextBox, ByVal cmbRuntimeMenu As ComboBox, ByRef bAddMenuBarText As Boolean)
        If txtMenuText.Text <> "" And txtEventText.Text <> "" Then
            If cmbRuntimeMenu.Text = "MenuBar" Then
                If txtMenuBarMenu.Text = "" And Not bAddMenuBarText Then
                    MsgBox("MenuBar text has not been filled in.")
                End If
                bAddMenuBarText = True
            End If
            Dim strMenusList As String = strAppKey & "\Menus\" & cmbRuntimeMenu.Text & "\" & txtEventText.Text
            regKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(strMenusList)
            regKey.SetValue("Text", txtMenuText.Text)
        End If
    End Sub

    ''' <summary>
    ''' Blank text removes the value, and passing False tells DeleteValue not to throw when it is
    ''' already absent. Otherwise the text must parse as a non-negative 32-bit integer: "120" is
    ''' stored as DWORD 120 and "-5" is refused. "abc" or "3000000000" throw inside Convert.ToInt32
    ''' and are reported. Each refusal returns False without writing.
    ''' </summary>
    Private Function SetDWORDValue(ByRef regKey As Microsoft.Win32.RegistryKey, ByRef strDWordKey As String, ByVal strDWordText As String) As Boolean

        Dim iVal As Integer
        SetDWORDValue = True

        Try
            If strDWordText = "" Then
                regKey.DeleteValue(strDWordKey, False)
            Else
                iVal = Convert.ToInt32(strDWordText)
                If iVal < 0 Then
                    MsgBox(strDWordKey & " cannot be negative")
                    SetDWORDValue = False
                Else
                    regKey.SetValue(strDWordKey, iVal)
                End If
            End If

        Catch ex As Exception
            MsgBox("Error setting " & strDWordKey & ". " & ex.Message)
            SetDWORDValue = False
        End Try

    End Function
#Region "Size Text Box Enter Events"

    ''' <summary>
    ''' Selecting the contents on entry lets a typed value replace the old one; the other Enter
    ''' handlers below do the same for their boxes.
    ''' </summary>
    Private Sub txtInitSizeX_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInitSizeX.Enter
        txtInitSizeX.SelectAll()
    End Sub

    Private Sub txtInitSizeY_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInitSizeY.Enter
        txtInitSizeY.SelectAll()
    End Sub
    Private Sub txtMinSizeX_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMinSizeX.Enter
        txtMinSizeX.SelectAll()
    End Sub

    Private Sub txtMinSizeY_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMinSizeY.Enter
        txtMinSizeY.SelectAll()
    End Sub
#End Region
#Region "Runtime Menu Text Box Enter Events"
    Private Sub txtEventText1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventText1.Enter
        txtEventText1.SelectAll()
    End Sub

    Private Sub txtEventText2_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventText2.Enter
        txtEventText2.SelectAll()
    End Sub

    Private Sub txtEventText3_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventText3.Enter
        txtEventText3.SelectAll()
    End Sub

    Private Sub txtEventText4_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventText4.Enter
        txtEventText4.SelectAll()
    End Sub

    Private Sub txtMenuText1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMenuText1.Enter
        txtMenuText1.SelectAll()
    End Sub

    Private Sub txtMenuText2_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMenuText2.Enter
        txtMenuText2.SelectAll()
    End Sub

    Private Sub txtMenuText3_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMenuText3.Enter
        txtMenuText3.SelectAll()
    End Sub

    Private Sub txtMenuText4_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMenuText4.Enter
        txtMenuText4.SelectAll()
    End Sub

#End Region

    Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread, and visual styles must be
    ''' enabled before Application.Run creates the first form.
    ''' </summary>
    <System.STAThread()> _
    Public Shared Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New UserPanelRegTool())
    End Sub

End Class
