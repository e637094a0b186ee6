Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' 009's XML import connector (ACXMLAI), started through ./start on a capture site of its own.
''' </summary>
Public Class ImportConnectorTests
    Implements IDisposable

    ''' <summary>
    ''' Later instances of the service are registered under this name with ":n" added, as the
    ''' install test shows.
    ''' </summary>
    Private Const cm_strService As String = "galtarix capture import connector - xml"
    ''' <summary>
    ''' Each test gets its own site, whose folder Dispose deletes.
    ''' </summary>
    Private ReadOnly m_oSite As New CaptureSite
    Private ReadOnly m_strImport As String

    Public Sub New()
        m_strImport = Path.Combine(m_oSite.Folder, "import.xml")
        File.WriteAllText(m_strImport, "<ImportSession UserID='Admin'><Batches><Batch Name='B1' BatchClassName='Invoices'/></Batches></ImportSession>")
        ' The Invoices batch class must exist for the import file's batch to refer to. DataHost
        ' exits 0 when the SQL runs.
        Assert.Equal(0, m_oSite.Run("Galtarix.DataHost", "sql", "admin", "INSERT INTO BatchDef (Name) VALUES ('Invoices')"))
    End Sub

    Private Function ErrorLog() As String
        ' Single requires exactly one ERR_ file in the local Logs folder.
        Return File.ReadAllText(Directory.GetFiles(Path.Combine(m_oSite.LocalPath, "Logs"), "ERR_*.txt").Single())
    End Function

    Private Sub AssertNothingImported()
        ' A batch still without a Processed attribute and no Batches folder on the server show
        ' that nothing was imported.
        Assert.Null(XDocument.Load(m_strImport).Root.Element("Batches").Element("Batch").Attribute("Processed"))
        Assert.False(Directory.Exists(Path.Combine(m_oSite.ServerPath, "Batches")))
    End Sub

    <Fact>
    Public Sub TheImportRunEndsAtTheRefusedLicence()
        Dim strLog As String = Path.Combine(m_oSite.Folder, "acxmlai.txt")
        ' The licence server's engine holds no licence. ACXMLAI still exits 0, writes its log as
        ' UTF-16, and records the refusal in the error log.
        Assert.Equal(0, m_oSite.RunLicensed("ACXMLAI", "/l:" & strLog, "/f:" & m_strImport))

        Assert.Contains("Not licensed.", File.ReadAllText(strLog, Text.Encoding.Unicode))
        Assert.Contains(vbTab & "ProcessUnhandledException" & vbTab & "0" & vbTab, ErrorLog())
        AssertNothingImported()
    End Sub

    <Fact>
    Public Sub AServiceRunEndsAtTheRefusedEnterpriseLicenceInTheEventLog()
        ' This makes Mono write event log entries as files under the site's events folder.
        m_oSite.Environment("MONO_EVENTLOG_TYPE") = "local:" & Path.Combine(m_oSite.Folder, "events")
        Assert.Equal(0, m_oSite.RunLicensed("ACXMLAI", "/l:" & Path.Combine(m_oSite.Folder, "acxmlai.txt"), "/f:" & m_strImport, "-NoLogo", "-Service"))

        Dim strEvents As String = String.Join("", Directory.GetFiles(Path.Combine(m_oSite.Folder, "events"), "*.log", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText))
        Assert.Contains("Source: Galtarix Capture Import Connector - XML", strEvents)
        Assert.Contains("Not licensed.", strEvents)
        AssertNothingImported()
    End Sub

    Private Function ServiceCommandLine(strService As String) As String
        ' Mono keeps registry keys in lowercase folders, and the service name becomes a folder as
        ' written.
        Dim strValues As String = Path.Combine(m_oSite.Folder, "registry", "LocalMachine", "system", "currentcontrolset", "services", strService, "values.xml")
        Return XDocument.Load(strValues).Root.Elements("value").Single(Function(v) v.Attribute("name").Value = "ImagePath").Value
    End Function

    <Fact>
    Public Sub InstallAddsInstancesWithTheirCommandLinesUpToTenAndUninstallAllRemovesThem()
        Dim strExe As String = """" & Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "ACXMLAI.exe")) & """"
        Dim strServices As String = Path.Combine(m_oSite.Folder, "registry", "LocalMachine", "system", "currentcontrolset", "services")

        ' The first install gets the given options, spelled as -Poll:30, and the second gets
        ' instance 2 with the defaults.
        Assert.Equal(0, m_oSite.Run("ACXMLAI", "/install", "-poll:30", "/f:C:\Import\*.xml"))
        Assert.Equal(0, m_oSite.Run("ACXMLAI", "/install"))
        Assert.Equal(strExe & " -Poll:30 /f:C:\Import\*.xml -NoLogo -Service", ServiceCommandLine(cm_strService))
        Assert.Equal(strExe & " -Poll  -NoLogo -Service -instance:2", ServiceCommandLine(cm_strService & ":2"))

        ' Eight more installs reach ten instances. An eleventh still exits 0 but adds no service.
        For n As Integer = 3 To 10
            Assert.Equal(0, m_oSite.Run("ACXMLAI", "/install"))
        Next
        Assert.Equal(0, m_oSite.Run("ACXMLAI", "/install"))
        Assert.Equal(10, Directory.GetDirectories(strServices).Length)

        ' Uninstalling instance 2 removes only its key, and /all removes the rest.
        Assert.Equal(0, m_oSite.Run("ACXMLAI", "/uninstall", "/instance:2"))
        Assert.False(Directory.Exists(Path.Combine(strServices, cm_strService & ":2")))
        Assert.Equal(0, m_oSite.Run("ACXMLAI", "/uninstall", "/all"))
        Assert.Empty(Directory.GetDirectories(strServices))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSite.Dispose()
    End Sub
End Class
