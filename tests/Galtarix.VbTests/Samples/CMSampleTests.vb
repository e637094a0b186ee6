Imports System.IO
Imports System.Xml.Linq
Imports CMSample
Imports Galtarix.AscentCaptureModule
Imports Galtarix.IKdoLib

''' <summary>
''' 048's custom module sample on batches that an import made (the runtime's stand-ins: import
''' and DBLite), its exchange files in a working folder of its own.
''' </summary>
Public Class CMSampleTests
    Inherits ValidationTest

    ''' <summary>
    ''' Server comes from ValidationTest. The work folder under it holds the page files and the
    ''' exchange XML files.
    ''' </summary>
    Private ReadOnly m_strWork As String = Path.Combine(Server, "work")
    ''' <summary>
    ''' The current directory is kept because the sample's exchange files are read here by relative
    ''' name in the work folder; Dispose restores it.
    ''' </summary>
    Private ReadOnly m_strCurrent As String = Environment.CurrentDirectory

    Public Sub New()
        Directory.CreateDirectory(m_strWork)
        Environment.CurrentDirectory = m_strWork
        ' Every batch imported in these tests goes into batch class Invoices.
        Sql("INSERT INTO BatchDef (Name) VALUES ('Invoices')")
    End Sub

    Public Overrides Sub Dispose()
        ' Restored first, so the current directory no longer points into the work folder when the
        ' base cleanup runs.
        Environment.CurrentDirectory = m_strCurrent
        MyBase.Dispose()
    End Sub

    ''' <summary>A ready batch: a loose TIFF page, document 1 with a PDF page, document 2 with a TIFF page.</summary>
    Private Function ImportBatch(strName As String) As Integer
        Dim oLogin As New ImportLogin()
        oLogin.Login("Admin", "")
        ' Fully qualified because the enclosing function is also named ImportBatch.
        Dim oBatch As Galtarix.AscentCaptureModule.ImportBatch = oLogin.CreateBatch("Invoices", strName)
        ' Passing Nothing as the document makes the page a loose page of the batch.
        oBatch.ImportPage(Nothing, Page("a.tif"), "a.tif")
        ' Each CreateDocument call adds one document named by Invoice, so the batch ends up with
        ' documents 1 and 2.
        oBatch.ImportPage(oBatch.CreateDocument(Nothing, "Invoice"), Page("b.pdf"), "b.pdf")
        oBatch.ImportPage(oBatch.CreateDocument(Nothing, "Invoice"), Page("c.tif"), "c.tif")
        ' Closing the import leaves the batch Ready, as the later State queries expect.
        oBatch.Close()
        Return oBatch.BatchID
    End Function

    Private Function Page(strName As String) As String
        Dim strFile As String = Path.Combine(m_strWork, strName)
        ' Each page file holds its own name as text, so a later read can tell which file was
        ' stored.
        File.WriteAllText(strFile, strName)
        Return strFile
    End Function

    ''' <summary>The first column of each row of a query on the batch's database.</summary>
    Private Shared Function BatchSql(nBatchID As Integer, strSql As String) As List(Of String)
        Dim oDb As New KdoDatabase()
        ' Opens the database of the batch with that ID, with Nothing as the first argument.
        oDb.OpenOldBatch(Nothing, nBatchID)
        Dim oRows As New List(Of String)
        Dim oRs As KdoRecordset = oDb.OpenRecordset(strSql)
        ' Reads until EOF and keeps column 0 of each row as text; a query with no rows gives an
        ' empty list.
        While Not oRs.EOF
            oRows.Add(oRs.FieldValueString(0))
            oRs.MoveNext()
        End While
        ' Closed before returning, since each call opens its own database.
        oDb.Close()
        Return oRows
    End Function

    Private Shared Sub Click(oForm As Form, strButton As String)
        Dialogs.Find(Of Button)(oForm, strButton).PerformClick()
    End Sub

    Private Shared Function Text(oForm As Form, strControl As String) As String
        Return Dialogs.Find(Of Control)(oForm, strControl).Text
    End Function

    <Fact>
    Public Sub ABatchGoesOutAsXmlAndComesBackWithANewPage()
        Dim nBatchID As Integer = ImportBatch("March")
        Using oDialogs As New Dialogs(), oForm As New frmGeneric()
            oForm.Show()
            ' Open Next takes the waiting batch and writes RtExport.xml into the current folder,
            ' which is the work folder.
            Click(oForm, "btnOpenNext")
            Assert.Equal("Process Batch: March", Text(oForm, "lblProcess"))
            Dim oBatch As XElement = XDocument.Load("RtExport.xml").Root.Element("Batch")
            ' Only the loose page is listed under the batch's own Pages, with its stored image
            ' name.
            Assert.Equal({"00000001.tif"}, oBatch.Element("Pages").Elements("Page").Select(Function(p) p.Attribute("ImageFile").Value))
            ' Only the PDF page carries an Extension attribute. The TIFF page has none, so ?.
            ' yields Nothing for it.
            Assert.Equal({"PDF", Nothing}, oBatch.Descendants("Document").Select(Function(d) d.Element("Pages").Element("Page").Attribute("Extension")?.Value))
            ' Close Batch is still disabled before Copy Batch is clicked.
            Assert.False(Dialogs.Find(Of Button)(oForm, "btnCloseBatch").Enabled)

            ' Copy Batch, then the page d.jpg added in a new document, then Close Batch, which
            ' brings the changes back into the batch.
            Click(oForm, "btnCopyBatch")
            Dialogs.Find(Of TextBox)(oForm, "txtPageFile").Text = Page("d.jpg")
            Dialogs.Find(Of CheckBox)(oForm, "chkNewDocument").Checked = True
            Click(oForm, "btnCreatePage")
            Click(oForm, "btnCloseBatch")

            Assert.Empty(oDialogs.Messages)
            Assert.Equal("Process Batch: ", Text(oForm, "lblProcess"))
            Assert.False(Dialogs.Find(Of Button)(oForm, "btnOpenNext").Enabled)
            oForm.Close()
        End Using
        ' The new document is DocID 3, after documents 1 and 2. Its stored page file holds the
        ' text "d.jpg" that Page wrote.
        Dim strPage As String = BatchSql(nBatchID, "SELECT p.ImageFile FROM ImportPage p JOIN ImportDocument d ON d.DocID = p.DocID WHERE d.DocID = 3").Single()
        Assert.Equal("d.jpg", File.ReadAllText(strPage))
        ' After the close, the batch is Ready again and BatchCustomModule records the sample by
        ' its name.
        Assert.Equal({"Ready"}, BatchSql(nBatchID, "SELECT State FROM ImportBatch"))
        Assert.Equal({"Galtarix.Sample"}, BatchSql(nBatchID, "SELECT Name FROM BatchCustomModule"))
    End Sub

    <Fact>
    Public Sub TheNonImageFilesAndTheReleaseStatusComeFromTheExport()
        ImportBatch("March")
        Using oDialogs As New Dialogs(), oForm As New frmGeneric()
            oForm.Show()
            Click(oForm, "btnOpenNext")
            Dim astrFiles As String() = Nothing
            ' The non-image files form is modal, so the answerer copies its list and closes it;
            ' otherwise the click would not return.
            Using oList As New AnsweredForm("frmNonImageFiles",
                    Sub(f)
                        astrFiles = Dialogs.Find(Of ListView)(f, "lvNonimageFiles").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
                        f.Close()
                    End Sub)
                Click(oForm, "cmdNonImageFiles")
            End Using
            ' The PDF page is the only non-image file listed, under the server's Images folder.
            Assert.Equal({Path.Combine(Server, "Images", "00000001", "00000002.pdf")}, astrFiles)
            Click(oForm, "cmdReleaseStat")
            ' Release status shows one message for each document.
            Assert.Equal({"Doc #1 Not Released", "Doc #2 Not Released"}, oDialogs.Messages)
            oForm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ACorruptExchangeFileLeavesTheBatchOpenAndUnchanged()
        Dim nBatchID As Integer = ImportBatch("March")
        Using oDialogs As New Dialogs(), oForm As New frmGeneric()
            oForm.Show()
            Click(oForm, "btnOpenNext")
            ' Corrupt Batch writes RtImport.xml with Priority "Low", a value the close is expected
            ' to refuse.
            Click(oForm, "btnCorruptBatch")
            Assert.Equal("Low", XDocument.Load("RtImport.xml").Root.Element("Batch").Attribute("Priority").Value)
            Click(oForm, "btnCloseBatch")
            ' The import is refused with a single message naming the bad value. The batch stays
            ' open, and its Priority and custom module rows are left unchanged.
            Assert.Contains("Priority ""Low""", oDialogs.Messages.Single())
            Assert.Equal("Process Batch: March", Text(oForm, "lblProcess"))
            Assert.Equal({""}, BatchSql(nBatchID, "SELECT Priority FROM ImportBatch"))
            Assert.Empty(BatchSql(nBatchID, "SELECT Name FROM BatchCustomModule"))
            oForm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DocumentsOpenByRangeAndTheBatchClosesInError()
        Dim nBatchID As Integer = ImportBatch("March")
        Using oDialogs As New Dialogs(), oForm As New frmGeneric()
            oForm.Show()
            ' Index 1 selects the mode that opens documents by range; the count label then shows
            ' the batch's two documents.
            Dialogs.Find(Of ComboBox)(oForm, "cmbProcessMode").SelectedIndex = 1
            Click(oForm, "btnOpenNext")
            Assert.Equal("2", Text(oForm, "lblDocCount"))
            Dialogs.Find(Of TextBox)(oForm, "txtStartDoc").Text = "3"
            Click(oForm, "btnOpenDocs")
            ' A start of 3 lies beyond the two documents, so it is refused with a message giving
            ' the range.
            Assert.Equal("Please enter a starting value between 1 and 2.", oDialogs.Messages.Single())

            Dialogs.Find(Of TextBox)(oForm, "txtStartDoc").Text = "2"
            Click(oForm, "btnOpenDocs")
            ' Starting at 2 exports only document 2 into DcExport.xml.
            Assert.Equal({"2"}, XDocument.Load("DcExport.xml").Descendants("Document").Select(Function(d) d.Attribute("DocID").Value))
            Click(oForm, "btnCorruptDoc")
            Click(oForm, "btnCloseDocs")
            ' A corrupt document file with Confidence "None" makes the close fail. The documents
            ' stay open, so Open Docs stays disabled.
            Assert.Contains("Confidence ""None""", oDialogs.Messages.Last())
            Assert.False(Dialogs.Find(Of Button)(oForm, "btnOpenDocs").Enabled)

            ' A valid import is built by hand: the export with Confidence="85" put before each
            ' Released attribute.
            File.WriteAllText("DcImport.xml", File.ReadAllText("DcExport.xml").Replace("Released=", "Confidence=""85"" Released="))
            Click(oForm, "btnCloseDocs")
            Assert.True(Dialogs.Find(Of Button)(oForm, "btnOpenDocs").Enabled)
            ' The import file is deleted once the close accepts it.
            Assert.False(File.Exists("DcImport.xml"))

            Click(oForm, "btnCopyBatch")
            ' State index 2, with an error number and text, closes the batch in error.
            Dialogs.Find(Of ComboBox)(oForm, "cmbState").SelectedIndex = 2
            Dialogs.Find(Of TextBox)(oForm, "txtErrNum").Text = "42"
            Dialogs.Find(Of TextBox)(oForm, "txtErrString").Text = "Torn page"
            Click(oForm, "btnCloseBatch")
            ' Only the range message and the corrupt-document message were raised, so the final
            ' close added none.
            Assert.Equal(2, oDialogs.Messages.Count)
            oForm.Close()
        End Using
        ' Document 1 was never opened, so only document 2 received confidence 85.
        Assert.Equal({"", "85"}, BatchSql(nBatchID, "SELECT Confidence FROM ImportDocument ORDER BY DocID"))
        ' The || operator joins state, error code and error text into one column.
        Assert.Equal({"Error|42|Torn page"}, BatchSql(nBatchID, "SELECT State || '|' || ErrorCode || '|' || ErrorText FROM ImportBatch"))
    End Sub

    <Fact>
    Public Sub ASelectedBatchKeepsItsCustomStringAndASuspendedOneWaitsNoMore()
        ImportBatch("March")
        Dim nBatchID As Integer = ImportBatch("April")
        Using oDialogs As New Dialogs(), oForm As New frmGeneric()
            oForm.Show()
            ' Select Batch lists each ready batch as ID, two spaces, name and class. The answer
            ' picks the second batch, April, and accepts.
            Using oList As New AnsweredForm("Select Batch",
                    Sub(f)
                        Dim oBatches As ListBox = f.Controls.OfType(Of ListBox)().Single()
                        Assert.Equal({"1  March (Invoices)", "2  April (Invoices)"}, oBatches.Items.Cast(Of String)())
                        oBatches.SelectedIndex = 1
                        f.AcceptButton.PerformClick()
                    End Sub)
                Click(oForm, "btnSelect")
            End Using
            Assert.Equal("Process Batch: April", Text(oForm, "lblProcess"))
            Dialogs.Find(Of TextBox)(oForm, "txtCustomStringName").Text = "Note"
            Dialogs.Find(Of TextBox)(oForm, "txtCustomStringValue").Text = "rescan"
            ' The custom string Note = "rescan" is set on the open batch.
            Click(oForm, "btnSetCustomString")
            Click(oForm, "btnCopyBatch")
            ' State index 1 closes the batch Suspended, as the final query checks.
            Dialogs.Find(Of ComboBox)(oForm, "cmbState").SelectedIndex = 1
            Click(oForm, "btnCloseBatch")
            Assert.Empty(oDialogs.Messages)
            oForm.Close()
        End Using
        ' A second runtime session reads back the custom string and the count of available
        ' batches.
        Dim oManager As New clsBatchManager()
        oManager.LoginToRuntimeSession("Galtarix.Sample")
        Assert.Equal("rescan", oManager(nBatchID, "Note"))
        ' Only one batch is available and April cannot be opened, so the suspended batch no longer
        ' waits.
        Assert.Equal(1, oManager.AvailableBatchCount)
        Assert.False(oManager.BatchOpen(nBatchID, 0))
        ' Called before BatchSql opens the batch's database again.
        oManager.ReleaseComObjects()
        Assert.Equal({"Suspended"}, BatchSql(nBatchID, "SELECT State FROM ImportBatch"))
    End Sub

    <Fact>
    Public Sub ANewBatchEnablesOpenNext()
        Using oDialogs As New Dialogs(), oForm As New frmGeneric()
            oForm.Show()
            Dim btnOpenNext As Button = Dialogs.Find(Of Button)(oForm, "btnOpenNext")
            ' With no batch waiting, Open Next starts disabled.
            Assert.False(btnOpenNext.Enabled)
            ImportBatch("March")
            Dim oWatch As Stopwatch = Stopwatch.StartNew()
            ' Polls for up to 8 seconds and pumps messages, so the form's own checks can run and
            ' enable the button.
            While Not btnOpenNext.Enabled AndAlso oWatch.ElapsedMilliseconds < 8000
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            End While
            Assert.True(btnOpenNext.Enabled)
            oForm.Close()
        End Using
    End Sub
End Class
