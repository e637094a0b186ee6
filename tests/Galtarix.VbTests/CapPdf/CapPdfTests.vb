Imports System.IO
Imports Galtarix.CapPdf
Imports Galtarix.ReleaseLib

''' <summary>
''' 030's PDF release setup form as the release setup script shows it: settings from the document
''' class's release setup data, workflows and dictionaries from the workgroup hub (through the
''' capture notifier of 025), saved back on Apply.
''' </summary>
Public Class CapPdfTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own hub folder, which
    ''' Dispose deletes.
    ''' </summary>
    Private ReadOnly m_hub As String = Path.Combine(Path.GetTempPath(), "galtarix-hub-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(m_hub, "Workflows"))
        Directory.CreateDirectory(Path.Combine(m_hub, "Dictionaries"))
        File.WriteAllText(Path.Combine(m_hub, "Workflows", "Invoices.wfl"), "")
        File.WriteAllText(Path.Combine(m_hub, "Workflows", "PDF Image Only.wfl"), "")
        File.WriteAllText(Path.Combine(m_hub, "Dictionaries", "legal.dic"), "")
        File.WriteAllText(Path.Combine(m_hub, "Dictionaries", "medical.dic"), "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_hub, True)
    End Sub

    ''' <summary>
    ''' One index field, one batch field, the settings under "PDF …" keys, and a single link from
    ''' Customer to the title header.
    ''' </summary>
    Private Function NewSetupData(ByVal watchedFolder As String) As ReleaseSetupData
        Dim rd As New ReleaseSetupData
        rd.IndexFields.Add("Customer")
        rd.BatchFields.Add("Batch Description")
        rd.CustomProperties("PDF WorkgroupHub") = m_hub
        rd.CustomProperties("PDF WatchedFolder") = watchedFolder
        rd.CustomProperties("PDF Workflow") = "PDF Image Only"
        rd.CustomProperties("PDF Dictionary") = "medical"
        rd.CustomProperties("PDF ConfidenceThreshold") = "80"
        rd.Links.Add(New Galtarix.ReleaseLib.Link With {.Destination = "PDF Title Header Link", .Source = "Customer", .SourceType = LinkSourceType.IndexField})
        Return rd
    End Function

    <Fact>
    Public Sub SettingsComeFromTheSetupAndHubAndAreSavedBack()
        Dim rd As ReleaseSetupData = NewSetupData("/tmp/watched")
        Using frm As New frmAdobeAcrobatSetup(rd)
            Dim workflows As ComboBox = Dialogs.Find(Of ComboBox)(frm, "cmbWorkflow")
            ' The hub's two workflow files are listed in this order, and the saved "PDF Workflow"
            ' setting is selected.
            Assert.Equal({"Invoices", "PDF Image Only"}, workflows.Items.Cast(Of String)())
            Assert.Equal("PDF Image Only", workflows.Text)
            Assert.Equal("medical", Dialogs.Find(Of ComboBox)(frm, "cmbDictionary").Text)
            Assert.Equal(80D, Dialogs.Find(Of NumericUpDown)(frm, "confidenceThresholdUpDown").Value)

            Dialogs.Find(Of CheckBox)(frm, "chkNumericOnly").Checked = True
            Dim grid As DataGridView = Dialogs.Find(Of DataGridView)(frm, "docInfoDataGridView")
            ' Grid row 0 is the title header, filled from the link. Row 2 is the author header, as
            ' the saved link checked after Apply shows.
            Assert.Equal("Customer", grid(1, 0).Value)
            grid(1, 2).Value = "Batch Description"
            ' Clearing row 0 and filling row 2 should leave exactly one link: the author header
            ' taken from the batch field.
            grid(1, 0).Value = ""
            ' Apply writes the form's settings back into rd; the watched folder was not touched
            ' and must come back unchanged.
            frm.Apply(rd, True)
        End Using

        Assert.Equal("True", rd.CustomProperties("PDF NumericOnly"))
        Assert.Equal("/tmp/watched", rd.CustomProperties("PDF WatchedFolder"))
        Dim link As Galtarix.ReleaseLib.Link = rd.Links.Single()
        Assert.Equal("PDF Author Header Link", link.Destination)
        Assert.Equal("Batch Description", link.Source)
        Assert.Equal(LinkSourceType.BatchField, link.SourceType)
    End Sub

    <Fact>
    Public Sub AnInvalidSettingIsNamedAndFocusedAndNotSaved()
        Dim rd As ReleaseSetupData = NewSetupData("")
        Using frm As New frmAdobeAcrobatSetup(rd)
            ' The form is shown, since a control of a hidden form cannot take focus.
            frm.Show()
            ' An empty watched folder fails validation with this code and the message below.
            Assert.Equal(&H80040219, frm.Validate())
            Assert.Equal("The watched folder is required.", frm.ValidateError)
            frm.SetValidateFocus()
            Assert.Same(Dialogs.Find(Of TextBox)(frm, "txtWatchedFolder"), frm.ActiveControl)
            ' Apply refuses invalid settings by throwing, and the check after the Using block
            ' confirms nothing was saved.
            Assert.ThrowsAny(Of Exception)(Sub() frm.Apply(rd, True))
            ' Mono's Err keeps a raised error, for the next Catch on this thread too, until a Catch of
            ' Visual Basic ends: clear it, as the setup host's Catch does.
            Err.Clear()
        End Using
        Assert.False(rd.CustomProperties.ContainsKey("PDF NumericOnly"))
    End Sub

    <Fact>
    Public Sub ImageOnlyTakesItsWorkflowAndAnotherHubIsListedAnew()
        Using frm As New frmAdobeAcrobatSetup(NewSetupData("/tmp/watched"))
            Dim workflows As ComboBox = Dialogs.Find(Of ComboBox)(frm, "cmbWorkflow")
            ' Invoices is selected first, so the switch back to PDF Image Only can only come from
            ' choosing Image Only page content.
            workflows.SelectedIndex = 0
            Dialogs.Find(Of ComboBox)(frm, "cmbPageContent").Text = "Image Only"
            Assert.Equal("PDF Image Only", workflows.Text)

            ' A hub that is not there leaves the lists; a hub without workflows says so.
            Dim hub As TextBox = Dialogs.Find(Of TextBox)(frm, "txtWorkgroupHub")
            ' A path that does not exist leaves the two workflows from the first hub in the list.
            hub.Text = Path.Combine(m_hub, "missing")
            Assert.Equal(2, workflows.Items.Count)
            ' The Workflows folder itself has no Workflows subfolder, so the list becomes the
            ' single placeholder entry.
            hub.Text = Path.Combine(m_hub, "Workflows")
            Assert.Equal({"(No workgroup hub found)"}, workflows.Items.Cast(Of String)())
        End Using
    End Sub
End Class
