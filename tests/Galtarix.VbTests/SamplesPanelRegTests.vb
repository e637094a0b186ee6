Imports Microsoft.Win32
Imports Galtarix.Samples.PanelReg

Public Class SamplesPanelRegTests
    ''' <summary>
    ''' Ends with a backslash so a module name can be appended directly. A panel lives under AppKey,
    ''' the module, "\User Panels\", then the panel name.
    ''' </summary>
    Private Const AppKey As String = "Software\Galtarix Image Products\Ascent Capture\3.0\"

    <Fact>
    Public Sub SaveWritesThePanelAndRemoveDeletesOnlyThePanel()
        ' A unique panel name keeps the test's key apart from any key already in HKLM.
        Dim panel As String = "Test Panel " & Guid.NewGuid().ToString("N")
        Using dialogs As New Dialogs(), form As New UserPanelRegTool()
            form.Show()
            Dialogs.Find(Of TextBox)(form, "txtPanelName").Text = panel
            ' Only Scan is checked, so the panel must appear under Scan and not under QC.
            Dialogs.Find(Of CheckBox)(form, "chkScan").Checked = True
            Dialogs.Find(Of CheckBox)(form, "chkVisible").Checked = True
            Dialogs.Find(Of TextBox)(form, "txtMinSizeX").Text = "120"
            Dialogs.Find(Of Button)(form, "cmdSave").PerformClick()

            Assert.Equal({"The OCX Panel was added successfully."}, dialogs.Messages)
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(AppKey & "Scan\User Panels\" & panel)
                Assert.Equal("Sample OCX Title", key.GetValue("DisplayName"))
                Assert.Equal("Galtarix.SampleUserControl", key.GetValue("ProgID"))
                ' The "120" typed in is stored as a number, so the assert compares with the
                ' integer 120.
                Assert.Equal(120, key.GetValue("MinSizeX"))
                Assert.Equal(1, key.GetValue("Visible"))
                Assert.Equal("&Sample OCX", key.OpenSubKey("Menus\MenuBar").GetValue("Text"))
                ' The key name "Batch  Menu" has two spaces and must match exactly.
                Assert.Equal("&Batch Menu", key.OpenSubKey("Menus\Batch\Batch  Menu").GetValue("Text"))
            End Using
            Assert.Null(Registry.LocalMachine.OpenSubKey(AppKey & "QC\User Panels\" & panel))

            ' Remove deletes the panel's own key and keeps the Scan key above it.
            Dialogs.Find(Of Button)(form, "cmdRemove").PerformClick()
            Assert.Equal("The OCX Panel was removed successfully.", dialogs.Messages.Last())
            Assert.Null(Registry.LocalMachine.OpenSubKey(AppKey & "Scan\User Panels\" & panel))
            Assert.NotNull(Registry.LocalMachine.OpenSubKey(AppKey & "Scan"))
        End Using
    End Sub

    <Fact>
    Public Sub SaveStopsAtANegativeSize()
        Dim panel As String = "Test Panel " & Guid.NewGuid().ToString("N")
        Using dialogs As New Dialogs(), form As New UserPanelRegTool()
            form.Show()
            Dialogs.Find(Of TextBox)(form, "txtPanelName").Text = panel
            Dialogs.Find(Of CheckBox)(form, "chkQC").Checked = True
            ' A negative InitSizeY stops the save with one message. The panel key still exists,
            ' but without InitSizeY or Menus, so the check stops the writing partway.
            Dialogs.Find(Of TextBox)(form, "txtInitSizeY").Text = "-5"
            Dialogs.Find(Of Button)(form, "cmdSave").PerformClick()

            Assert.Equal({"InitSizeY cannot be negative"}, dialogs.Messages)
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(AppKey & "QC\User Panels\" & panel)
                Assert.Null(key.GetValue("InitSizeY"))
                Assert.Null(key.OpenSubKey("Menus"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SaveAsksForAModule()
        Using dialogs As New Dialogs(), form As New UserPanelRegTool()
            form.Show()
            ' With no module checked, Save shows only the prompt.
            Dialogs.Find(Of Button)(form, "cmdSave").PerformClick()
            Assert.Equal({"Check at least one module."}, dialogs.Messages)
        End Using
    End Sub
End Class
