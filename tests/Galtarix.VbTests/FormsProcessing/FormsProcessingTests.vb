''' <summary>
''' 056's forms-processing driver (CImp), run by examples/FPViewHost as the module's shell would,
''' on a waiting batch of a capture site of its own (ModuleSite).
''' </summary>
Public Class FormsProcessingTests
    Implements IDisposable

    ''' <summary>
    ''' The site's waiting batch is named March; the first test's output shows it has 3 pages in 2
    ''' documents.
    ''' </summary>
    Private ReadOnly m_oSite As New ModuleSite("March")

    Public Sub New()
        ' Document class 1 and its form type give the opened documents the class "Invoice" and the
        ' form "Invoice Form".
        Assert.Equal(0, m_oSite.Run("Galtarix.DataHost", "sql", "admin", "INSERT INTO DocumentDef (Name) VALUES ('Invoice'); INSERT INTO FormType (DocumentDefID, Name) VALUES (1, 'Invoice Form')"))
    End Sub

    <Fact>
    Public Sub EachWaitingBatchIsProcessedOnceWithItsDocumentsShown()
        Assert.Equal(0, m_oSite.Run("Galtarix.FPView.Host", "-u:Admin"))
        For Each strLine As String In {"BatchName = March", "BatchClass = Invoices", "PageTotal = 3", "DocumentTotal = 2",
                                       "Batch opened, batch ""March"", class ""Invoices""",
                                       "Document opened #1, class ""Invoice"", form ""Invoice Form""", "Status = Registering first page",
                                       "Document opened #2" & vbLf & "Status = Identifying form" & vbLf & "PageCount = 3", "Batch closed"}
            ' CRs are stripped so that the expected piece joined with vbLf matches output written
            ' with CRLF; its three lines must appear one after another.
            Assert.Contains(strLine, m_oSite.Output.Replace(vbCr, ""))
        Next

        ' The batch is processed once, so a second run no longer names March, and asking for batch
        ' 1 by number exits with 1.
        Assert.Equal(0, m_oSite.Run("Galtarix.FPView.Host", "-u:Admin"))
        Assert.DoesNotContain("March", m_oSite.Output)
        Assert.Equal(1, m_oSite.Run("Galtarix.FPView.Host", "-u:Admin", "/b:1"))
        Assert.Contains("Batch 1 does not wait for this module.", m_oSite.Output)
    End Sub

    <Fact>
    Public Sub AOneBatchRunTakesThatBatchAfterALogin()
        ' An unknown user fails at login with exit code 1, before any batch is taken.
        Assert.Equal(1, m_oSite.Run("Galtarix.FPView.Host", "-u:Nobody", "/b:1"))
        Assert.Contains("LoginFailException", m_oSite.Output)
        Assert.Equal(0, m_oSite.Run("Galtarix.FPView.Host", "-u:Admin", "/b:1"))
        Assert.Contains("Batch closed", m_oSite.Output)
    End Sub

    <Fact>
    Public Sub APasswordWithPunctuationLogsIn()
        Assert.Equal(0, m_oSite.Run("PrPFDataHost", "Admin", "", "adduser", "Clerk", "pa$$-w0rd!", "Clerk"))
        ' The text that adduser printed, trimmed, is passed to grant as its first argument.
        Assert.Equal(0, m_oSite.Run("PrPFDataHost", "Admin", "", "grant", m_oSite.Output.Trim(), "1", "3"))
        ' The $, - and ! in the password must reach the login unchanged through the process
        ' arguments.
        Assert.Equal(0, m_oSite.Run("Galtarix.FPView.Host", "-u:Clerk", "-p:pa$$-w0rd!", "/b:1"))
        Assert.Contains("Batch closed", m_oSite.Output)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSite.Dispose()
    End Sub
End Class
