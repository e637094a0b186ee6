Imports System.IO
Imports System.Xml.Linq

''' <summary>032's Export module, started through ./start on a capture site of its own.</summary>
Public Class ReleaseTests
    Implements IDisposable

    ''' <summary>
    ''' The site holds two Ready batches, ID 1 named "March" and ID 2 named "April", made by
    ''' ModuleSite's constructor. xUnit makes a new instance for each test and disposes it
    ''' afterwards, so every test starts on fresh batches.
    ''' </summary>
    Private ReadOnly m_oSite As New ModuleSite("March", "April")

    <Fact>
    Public Sub TheModuleTakesEachWaitingBatchOnce()
        ' The module runs until batch 2 has a row in BatchModule. The asserts then expect batch 1
        ' to have been closed as well, and each batch to carry exactly one closing row with
        ' ProcessID "7".
        m_oSite.RunUntil("Galtarix.Release", Function() m_oSite.ClosedBy(2).Count > 0, "-u:Admin")
        Assert.Equal({"7"}, m_oSite.ClosedBy(1))
        Assert.Equal({"7"}, m_oSite.ClosedBy(2))
    End Sub

    <Fact>
    Public Sub AOneBatchRunLogsInExportsThatBatchAndEnds()
        ' Run as user Nobody, the module still exits with 0. The error log gets a
        ' ProcessUnhandledException line with code 0, and batch 2 is left unclosed.
        Assert.Equal(0, m_oSite.RunLicensed("Galtarix.Release", "-u:Nobody", "/b:2"))
        Assert.Contains(vbTab & "ProcessUnhandledException" & vbTab & "0" & vbTab, File.ReadAllText(Directory.GetFiles(Path.Combine(m_oSite.LocalPath, "Logs"), "ERR_*.txt").Single()))
        Assert.Empty(m_oSite.ClosedBy(2))

        ' The same /b:2 run as Admin closes batch 2 and leaves batch 1 alone, so the run takes
        ' only the batch that /b names.
        Assert.Equal(0, m_oSite.RunLicensed("Galtarix.Release", "-u:Admin", "/b:2"))
        Assert.Equal({"7"}, m_oSite.ClosedBy(2))
        Assert.Empty(m_oSite.ClosedBy(1))
    End Sub

    <Fact>
    Public Sub InstallEntersEachInstanceWithItsServiceCommandLine()
        ' The services key sits under the site's own folder, where each installed service is a
        ' subfolder with a values.xml.
        Dim strServices As String = Path.Combine(m_oSite.Folder, "registry", "LocalMachine", "system", "currentcontrolset", "services")
        Dim strExe As String = """" & Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "Galtarix.Release.exe")) & """"
        Assert.Equal(0, m_oSite.Run("Galtarix.Release", "/install", "-poll:30", "-u:Admin"))
        ' A second /install with no options enters a second instance, which is named with the ":2"
        ' suffix.
        Assert.Equal(0, m_oSite.Run("Galtarix.Release", "/install"))
        Dim ImagePath = Function(strService As String) XDocument.Load(Path.Combine(strServices, strService, "values.xml")).Root.Elements("value").Single(Function(v) v.Attribute("name").Value = "ImagePath").Value
        Assert.Equal(strExe & " -poll:30 -u:Admin -NoLogo -Service", ImagePath("galtarix capture export"))
        ' The double space stands where the first instance had its options; with none given, the
        ' expected command line keeps both spaces.
        Assert.Equal(strExe & "  -NoLogo -Service -instance:2", ImagePath("galtarix capture export:2"))

        ' /uninstall /all removes every instance, leaving the services folder with no subfolders.
        Assert.Equal(0, m_oSite.Run("Galtarix.Release", "/uninstall", "/all"))
        Assert.Empty(Directory.GetDirectories(strServices))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSite.Dispose()
    End Sub
End Class
