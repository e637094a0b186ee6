Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports ACXMLAIS
Imports Galtarix.RENLETEC.Configuration

''' <summary>
''' 038's XML import processor, driven here as 009 drives it, into the capture runtime's stand-in
''' (the data layer's batch databases) of a capture site of its own.
''' </summary>
Public Class XmlImportTests
    Implements IDisposable

    ''' <summary>
    ''' Each test class instance gets its own capture site, and Dispose releases it, so batch
    ''' databases, folders and logs never carry over from one test to the next.
    ''' </summary>
    Private ReadOnly m_oSite As New CaptureSite
    Private ReadOnly m_strIn As String

    ''' <summary>
    ''' Writes three page files whose text ("page a", "page b", "page c") shows later which one was
    ''' copied. It then defines only the batch class Invoices, with an empty ImageDir. A batch
    ''' naming any other class, such as Receipts, has no class to be created in.
    ''' </summary>
    Public Sub New()
        m_strIn = Path.Combine(m_oSite.Folder, "in")
        Directory.CreateDirectory(Path.Combine(m_strIn, "images"))
        For Each strPage As String In {"a", "b", "c"}
            File.WriteAllText(Path.Combine(m_strIn, "images", strPage & ".tif"), "page " & strPage)
        Next
        ' The data host's exit code must be 0. Otherwise every test would fail later with a less
        ' telling error.
        Assert.Equal(0, m_oSite.Run("Galtarix.DataHost", "sql", "admin", "INSERT INTO BatchDef (Name, ImageDir) VALUES ('Invoices', '')"))
    End Sub

    ''' <summary>
    ''' Runs 038's processor here as 009 drives it once the import licence is granted, on the site's
    ''' server and local paths, until no batch is left; the files are those /f: would name (this
    ''' process's command line names none). Answers the batches, page files and messages, one a line.
    ''' </summary>
    Private Function Import() As String
        Dim strEvents As String = ""
        ' Both registry values are read before they are overwritten. The Finally block puts them
        ' back even if processing throws, so the site's paths never outlive the test.
        Dim aoPaths() As Object = {AscentInfo.GetRegistrySetting("ServerPath", Nothing, False), AscentInfo.GetRegistrySetting("LocalPath", Nothing, False)}
        AscentInfo.SetRegistrySetting("ServerPath", m_oSite.ServerPath, False)
        AscentInfo.SetRegistrySetting("LocalPath", m_oSite.LocalPath, False)
        Try
            Using oProcessor As New clsXMLFileProcessor
                ' The spec matches every .xml file in the import folder. A test that writes three
                ' files therefore imports all of them in one call.
                GetType(clsXMLFileProcessor).GetField("m_strFileSpec", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(oProcessor, Path.Combine(m_strIn, "*.xml"))
                ' Each handler appends one line to strEvents. None of them sets bCancel, so no
                ' event stops processing.
                AddHandler oProcessor.ProcessingBatch, Sub(strName As String, strClass As String, ByRef bCancel As Boolean) strEvents &= "Batch " & strName & vbLf
                AddHandler oProcessor.ProcessingFile, Sub(lCurrent As Integer, lMax As Integer, ByRef bCancel As Boolean) strEvents &= String.Format("Page file {0} of {1}", lCurrent, lMax) & vbLf
                AddHandler oProcessor.DisplayMessage, Sub(strMsg As String, ByRef bCancel As Boolean) strEvents &= strMsg & vbLf
                ' All the work happens inside DoProcessFiles. The loop just keeps calling it until
                ' it answers False.
                While oProcessor.DoProcessFiles()
                End While
            End Using
        Finally
            AscentInfo.SetRegistrySetting("ServerPath", aoPaths(0), False)
            AscentInfo.SetRegistrySetting("LocalPath", aoPaths(1), False)
        End Try
        Return strEvents
    End Function

    ''' <summary>
    ''' The file is reloaded from disk on every call, so it shows the attributes the processor wrote
    ''' back, such as Processed, ErrorCode and ErrorMessage. If the path matches nothing it answers
    ''' Nothing, which the check on unprocessed batches depends on.
    ''' </summary>
    Private Function Element(strFile As String, strXPath As String) As XElement
        Return XDocument.Load(Path.Combine(m_strIn, strFile)).XPathSelectElement(strXPath)
    End Function

    <Fact>
    Public Sub ImportsEachBatchWithItsFieldsFoldersDocumentsAndPagesOnce()
        ' The batch holds three pages: a.tif loose in the batch, b.tif in an Invoice document, and
        ' c.tif in a document inside folder Year, which is itself inside folder Customer.
        File.WriteAllText(Path.Combine(m_strIn, "invoices.xml"),
            "<ImportSession UserID='Admin'><Batches>" &
            "<Batch Name='March' BatchClassName='Invoices' Priority='3' RelativeImageFilePath='images'>" &
            "<BatchFields><BatchField Name='Region' Value='North'/></BatchFields>" &
            "<ExpectedBatchTotals><ExpectedBatchTotal Name='Amount' Value='120'/><ExpectedBatchTotal Name='Count' Value='0'/></ExpectedBatchTotals>" &
            "<Pages><Page ImportFileName='a.tif'/></Pages>" &
            "<Documents><Document FormTypeName='Invoice'><IndexFields><IndexField Name='Number' Value='42'/></IndexFields>" &
            "<Tables><Table Name='Lines'><TableRows><TableRow><IndexFields><IndexField Name='Item' Value='Pen'/></IndexFields></TableRow>" &
            "<TableRow><IndexFields><IndexField Name='Item' Value='Ink'/></IndexFields></TableRow></TableRows></Table></Tables>" &
            "<Pages><Page ImportFileName='b.tif' OriginalFileName='scan.tif'/></Pages></Document></Documents>" &
            "<Folders><Folder FolderClassName='Customer'><IndexFields><IndexField Name='Name' Value='ACME'/></IndexFields>" &
            "<Folders><Folder FolderClassName='Year'><Documents><Document><Pages><Page ImportFileName='c.tif'/></Pages></Document></Documents></Folder></Folders>" &
            "</Folder></Folders></Batch></Batches></ImportSession>")

        ' a.tif, b.tif and c.tif are counted together as one run of three page files.
        Assert.Contains("Page file 3 of 3", Import())
        Assert.Equal("1", Element("invoices.xml", "//Batch").Attribute("Processed").Value)
        ' BatchRows reads batch 1's database and joins each row's columns with '|'. Priority 3
        ' comes straight from the Batch attribute.
        Assert.Equal({"1|March|3|Ready"}, m_oSite.BatchRows(1, "SELECT b.BatchID, Name, Priority, State FROM Batch b JOIN ImportBatch i ON i.BatchID = b.BatchID", "BatchID", "Name", "Priority", "State"))
        ' Year's ParentFolderID of 1 records that it sits inside Customer.
        Assert.Equal({"1||Customer", "2|1|Year"}, m_oSite.BatchRows(1, "SELECT * FROM ImportFolder", "FolderID", "ParentFolderID", "FolderClass"))
        ' Document 2 lies in folder 2 (Year) and has no form type. Document 1 has no folder.
        Assert.Equal({"1||Invoice", "2|2|"}, m_oSite.BatchRows(1, "SELECT * FROM ImportDocument", "DocID", "FolderID", "FormType"))
        ' The first page has no DocID because it lies loose in the batch. Page 2 keeps its
        ' OriginalFileName, scan.tif.
        Assert.Equal({"|", "1|scan.tif", "2|"}, m_oSite.BatchRows(1, "SELECT * FROM ImportPage ORDER BY PageID", "DocID", "OriginalFileName"))
        ' The Count total, whose value is 0, has no row. Table rows are numbered 1 and 2 in the
        ' order they appear in the file.
        Assert.Equal({"Batch|1|||Region|North", "Total|1|||Amount|120", "Document|1|||Number|42", "Document|1|Lines|1|Item|Pen", "Document|1|Lines|2|Item|Ink", "Folder|1|||Name|ACME"},
                     m_oSite.BatchRows(1, "SELECT * FROM ImportField ORDER BY FieldID", "Owner", "OwnerID", "TableName", "RowNumber", "Name", "Value"))
        ' c.tif becomes page 3 of batch 1. Both IDs are zero-padded to eight digits in the image
        ' path.
        Assert.Equal("page c", File.ReadAllText(Path.Combine(m_oSite.ServerPath, "Images", "00000001", "00000003.tif")))

        ' A processed batch is not taken again.
        Assert.DoesNotContain("March", Import())
        ' A second run creates no batch 2.
        Assert.False(Directory.Exists(Path.Combine(m_oSite.ServerPath, "Batches", "2")))
    End Sub

    <Fact>
    Public Sub AFailedBatchGetsTheErrorAndIsDeletedUnlessTheSessionKeepsIt()
        ' missing.tif does not exist in images, so a.tif is imported first and then the batch
        ' fails.
        Const cm_strPages As String = "<Pages><Page ImportFileName='a.tif'/><Page ImportFileName='missing.tif'/></Pages>"
        File.WriteAllText(Path.Combine(m_strIn, "1.xml"),
            "<ImportSession UserID='Admin'><Batches><Batch Name='B1' BatchClassName='Receipts'/>" &
            "<Batch Name='B2' BatchClassName='Invoices' RelativeImageFilePath='images'>" & cm_strPages & "</Batch></Batches></ImportSession>")
        File.WriteAllText(Path.Combine(m_strIn, "2.xml"),
            "<ImportSession UserID='Admin' DeleteBatchOnError='0'><Batches>" &
            "<Batch Name='B3' BatchClassName='Invoices' RelativeImageFilePath='images'>" & cm_strPages & "</Batch></Batches></ImportSession>")
        File.WriteAllText(Path.Combine(m_strIn, "3.xml"),
            "<ImportSession UserID='Admin' Password='wrong'><Batches><Batch Name='B4' BatchClassName='Invoices'/></Batches></ImportSession>")

        Dim strEvents As String = Import()
        ' B1 names the undefined class Receipts.
        Assert.Equal("5", Element("1.xml", "//Batch[@Name='B1']").Attribute("ErrorCode").Value)
        Assert.Equal("9", Element("1.xml", "//Batch[@Name='B2']").Attribute("ErrorCode").Value)
        Assert.Contains("The page missing.tif could not be imported.", Element("1.xml", "//Page[@ImportFileName='missing.tif']").Attribute("ErrorMessage").Value)
        Assert.Equal("9", Element("2.xml", "//Batch").Attribute("ErrorCode").Value)
        ' The session with Password='wrong' is given code 4, and so is its batch.
        Assert.Equal("4", Element("3.xml", "/ImportSession").Attribute("ErrorCode").Value)
        Assert.Equal("4", Element("3.xml", "//Batch").Attribute("ErrorCode").Value)
        ' Every batch is marked Processed='1' even when it failed, so a later run takes none of
        ' them again.
        Assert.All({"1.xml", "2.xml", "3.xml"}, Sub(f) Assert.Null(Element(f, "//Batch[not(@Processed='1')]")))
        Assert.Contains("The batch B1 could not be created.", strEvents)

        ' B2 was deleted; B3, whose session keeps failed batches, stays open with its first page.
        Assert.Equal({"1"}, Directory.GetDirectories(Path.Combine(m_oSite.ServerPath, "Batches")).Select(AddressOf Path.GetFileName))
        Assert.Equal({"B3|Open"}, m_oSite.BatchRows(1, "SELECT Name, State FROM Batch JOIN ImportBatch USING (BatchID)", "Name", "State"))
        ' Only a.tif, imported before missing.tif failed, is kept.
        Assert.Equal(1, m_oSite.BatchRows(1, "SELECT PageID FROM ImportPage", "PageID").Count)
        ' Exactly one ERR_ file exists under the local Logs folder, and it holds the codes 9000
        ' and 9009 as tab-separated fields.
        Assert.Contains(vbTab & "9000" & vbTab & "9009" & vbTab, File.ReadAllText(Directory.GetFiles(Path.Combine(m_oSite.LocalPath, "Logs"), "ERR_*.txt").Single()))
    End Sub

    <Fact>
    Public Sub WithoutAnImportFileTheProcessorEndsWithItsFinalMessage()
        Dim strFinal As String = Nothing
        ' m_strFileSpec is left unset here, so the first call has no files to take.
        Using oProcessor As New clsXMLFileProcessor
            AddHandler oProcessor.DisplayFinalMessage, Sub(strMsg) strFinal = strMsg
            Assert.False(oProcessor.DoProcessFiles())
        End Using
        Assert.StartsWith("No import file is named", strFinal)
    End Sub

    ''' <summary>
    ''' The site's resources are released after each test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSite.Dispose()
    End Sub
End Class
