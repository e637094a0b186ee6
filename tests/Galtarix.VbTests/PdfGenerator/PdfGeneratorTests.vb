Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>062's PDF Generator module, started through ./start on a capture site of its own.</summary>
Public Class PdfGeneratorTests
    Implements IDisposable

    ''' <summary>
    ''' The site's waiting batch is named March.
    ''' </summary>
    Private ReadOnly m_oSite As New ModuleSite("March")

    Private Function PageCount(strPdf As String) As Integer
        ' Counts page objects: "/Type /Page" with or without the space matches, and the lookahead
        ' skips "/Type /Pages", the page tree node. So "/Type/Pages" is not counted, while "/Type
        ' /Page" is.
        Return Regex.Matches(File.ReadAllText(strPdf), "/Type\s*/Page\b(?!s)").Count
    End Function

    <Fact>
    Public Sub EachDocumentOfAWaitingBatchBecomesAPdfFileWithAPagePerImage()
        ' The module keeps running until the predicate holds, that is, until ClosedBy(1) reports
        ' something; it then holds one entry, "8".
        m_oSite.RunUntil("Galtarix.PdfGenerator", Function() m_oSite.ClosedBy(1).Count > 0, "-u:Admin")
        Assert.Equal({"8"}, m_oSite.ClosedBy(1))

        Dim strFolder As String = Path.Combine(m_oSite.ServerPath, "Images", "00000001")
        Assert.StartsWith("%PDF-", File.ReadAllText(Path.Combine(strFolder, "00000001.pdf")))
        Assert.Equal(1, PageCount(Path.Combine(strFolder, "00000001.pdf")))
        Assert.Equal(2, PageCount(Path.Combine(strFolder, "00000002.pdf")))
        ' Document 2's pages are 72 by 96 units.
        Assert.Matches("/MediaBox\s*\[\s*0 0 72 96\s*\]", File.ReadAllText(Path.Combine(strFolder, "00000002.pdf")))
    End Sub

    <Fact>
    Public Sub AServiceRunEndsAtTheRefusedEnterpriseLicenceInTheEventLog()
        ' The local: form of MONO_EVENTLOG_TYPE makes Mono write event log entries as files under
        ' that folder; they are read back below.
        m_oSite.Environment("MONO_EVENTLOG_TYPE") = "local:" & Path.Combine(m_oSite.Folder, "events")
        ' The refused licence still ends with exit code 0; it shows only in the events, and no
        ' batch is closed.
        Assert.Equal(0, m_oSite.RunLicensed("Galtarix.PdfGenerator", "-u:Admin", "-NoLogo", "-Service"))

        Dim strEvents As String = String.Join("", Directory.GetFiles(Path.Combine(m_oSite.Folder, "events"), "*.log", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText))
        Assert.Contains("Source: Galtarix Capture PDF Generator", strEvents)
        Assert.Contains("Not licensed.", strEvents)
        Assert.Empty(m_oSite.ClosedBy(1))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSite.Dispose()
    End Sub
End Class
