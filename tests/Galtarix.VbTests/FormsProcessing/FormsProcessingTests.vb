Imports System.IO

''' <summary>
''' 056's forms-processing driver (CImp), run by examples/FPViewHost as the module's shell would,
''' on the batches that an import made on a capture site of its own.
''' </summary>
Public Class FormsProcessingTests
    Implements IDisposable

    Private ReadOnly m_oSite As New CaptureSite

    Public Sub New()
        Dim strIn As String = Path.Combine(m_oSite.Folder, "in")
        Directory.CreateDirectory(strIn)
        For Each strPage As String In {"a", "b", "c"}
            File.WriteAllText(Path.Combine(strIn, strPage & ".tif"), "page " & strPage)
        Next
        File.WriteAllText(Path.Combine(strIn, "import.xml"), "<ImportSession UserID='Admin'><Batches>" &
            "<Batch Name='March' BatchClassName='Invoices'><Documents>" &
            "<Document FormTypeName='Invoice Form'><Pages><Page ImportFileName='a.tif'/></Pages></Document>" &
            "<Document FormTypeName='Letter'><Pages><Page ImportFileName='b.tif'/><Page ImportFileName='c.tif'/></Pages></Document>" &
            "</Documents></Batch></Batches></ImportSession>")
        Assert.Equal(0, m_oSite.Run("Galtarix.DataHost", "sql", "admin", "INSERT INTO BatchDef (Name) VALUES ('Invoices'); " &
            "INSERT INTO DocumentDef (Name) VALUES ('Invoice'); INSERT INTO FormType (DocumentDefID, Name) VALUES (1, 'Invoice Form')"))
        Assert.Equal(0, m_oSite.Run("Galtarix.XmlImport.Host", "/f:" & Path.Combine(strIn, "import.xml")))
    End Sub

    <Fact>
    Public Sub EachWaitingBatchIsProcessedOnceWithItsDocumentsShown()
        Assert.Equal(0, m_oSite.Run("Galtarix.FPView.Host", "-u:Admin"))
        For Each strLine As String In {"BatchName = March", "BatchClass = Invoices", "PageTotal = 3", "DocumentTotal = 2",
                                       "Batch opened, batch ""March"", class ""Invoices""",
                                       "Document opened #1, class ""Invoice"", form ""Invoice Form""", "Status = Registering first page",
                                       "Document opened #2" & vbLf & "Status = Identifying form" & vbLf & "PageCount = 3", "Batch closed"}
            Assert.Contains(strLine, m_oSite.Output.Replace(vbCr, ""))
        Next

        Assert.Equal(0, m_oSite.Run("Galtarix.FPView.Host", "-u:Admin"))
        Assert.DoesNotContain("March", m_oSite.Output)
        Assert.Equal(1, m_oSite.Run("Galtarix.FPView.Host", "-u:Admin", "/b:1"))
        Assert.Contains("Batch 1 does not wait for this module.", m_oSite.Output)
    End Sub

    <Fact>
    Public Sub AOneBatchRunTakesThatBatchAfterALogin()
        Assert.Equal(1, m_oSite.Run("Galtarix.FPView.Host", "-u:Nobody", "/b:1"))
        Assert.Contains("LoginFailException", m_oSite.Output)
        Assert.Equal(0, m_oSite.Run("Galtarix.FPView.Host", "-u:Admin", "/b:1"))
        Assert.Contains("Batch closed", m_oSite.Output)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSite.Dispose()
    End Sub
End Class
