Imports System.IO
Imports System.Xml.Linq
Imports Galtarix.AscentCapture.ImportExport
Imports Galtarix.IKdoLib
Imports Galtarix.RENLETEC.Configuration

''' <summary>
''' 033's import/export engine as the Administration module drives it, on sites of their own: each
''' site is a server path with its system database; Site switches the machine's ServerPath to one.
''' </summary>
Public Class ImportExportTests
    Implements IDisposable

    ''' <summary>
    ''' A unique root for this instance, made from a GUID in the "N" format (32 hex digits, no
    ''' hyphens). Every site and transfer folder lives under it, and Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly m_strRoot As String = Path.Combine(Path.GetTempPath(), "galtarix-impexp-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The machine's ServerPath is read when the instance is built, so Dispose can put it back
    ''' after Site calls overwrite it.
    ''' </summary>
    Private ReadOnly m_oServerPath As Object = AscentInfo.GetRegistrySetting("ServerPath", Nothing, False)
    ''' <summary>
    ''' Collects the messages of every Work made through NewWork for the whole test, so later
    ''' asserts also see warnings from earlier transfers.
    ''' </summary>
    Private ReadOnly m_oMessages As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The setting is restored before the folder is deleted, so it is already back even if the
        ' delete throws.
        AscentInfo.SetRegistrySetting("ServerPath", m_oServerPath, False)
        Directory.Delete(m_strRoot, True)
    End Sub

    ''' <summary>Makes the named site the machine's server path; answers that path.</summary>
    Private Function Site(strName As String) As String
        Dim strServer As String = Path.Combine(m_strRoot, strName)
        Directory.CreateDirectory(strServer)
        ' Rows, Sql and OpenDb open the database without a path, so from here on they act on this
        ' site. Calling Site again with the same name reuses the folder, because CreateDirectory
        ' does not fail when it exists.
        AscentInfo.SetRegistrySetting("ServerPath", strServer, False)
        Return strServer
    End Function

    Private Function Folder(strName As String) As String
        ' Like Site, but it leaves ServerPath alone; it answers the full path and creates the
        ' folder if needed.
        Return Directory.CreateDirectory(Path.Combine(m_strRoot, strName)).FullName
    End Function

    Private Shared Function Rows(strSql As String) As List(Of String)
        Dim oDb As New KdoDatabase
        oDb.Open()
        Dim oRows As New List(Of String)
        Try
            Dim oRs As KdoRecordset = oDb.OpenRecordset(strSql)
            While Not oRs.EOF
                ' Only column 0 is read, so the tests join several fields into one column with ||.
                oRows.Add(CStr(oRs.FieldValue(0)))
                oRs.MoveNext()
            End While
        Finally
            oDb.Close()
        End Try
        Return oRows
    End Function

    Private Shared Sub Sql(strSql As String)
        Dim oDb As New KdoDatabase
        oDb.Open()
        oDb.Execute(strSql)
        oDb.Close()
    End Sub

    ''' <summary>A new engine on the current site's open system database, its messages kept.</summary>
    Private Function NewWork(oDb As KdoDatabase) As Work
        Dim oWork As New Work
        oWork.SetDatabase(oDb)
        ' The handler takes the message ByRef to match the event's signature.
        AddHandler oWork.Message, Sub(ByRef strMsg As String) m_oMessages.Add(strMsg)
        Return oWork
    End Function

    Private Shared Function OpenDb() As KdoDatabase
        Dim oDb As New KdoDatabase
        oDb.Open()
        Return oDb
    End Function

    ''' <summary>Exports the batch classes named, with or without the profiles, from the current site to the folder.</summary>
    Private Sub Export(strFolder As String, bProfiles As Boolean, ParamArray astrNames As String())
        Dim oDb As KdoDatabase = OpenDb()
        ' The Work is disposed at End Using, before the database it was given is closed.
        Using oWork As Work = NewWork(oDb)
            ' The export reads from the server path that Site last selected.
            oWork.SourceDirectory = AscentInfo.ServerPath
            oWork.DestinationDirectory = strFolder
            oWork.CreateDestinationDirectory()
            oWork.TransferType = Work.TransferDirection.ExportToXml
            oWork.ImportExportBatchClassData = True
            oWork.ImportExportUserProfile = bProfiles
            ' Both profile flags follow bProfiles, so a batch-class-only export leaves out user
            ' profiles and the other profile kind alike.
            oWork.ImportExportKCNSProfile = bProfiles
            For Each strName As String In astrNames
                oWork.Add(strName)
            Next
            oWork.Transfer()
        End Using
        oDb.Close()
    End Sub

    ''' <summary>
    ''' Gives Invoices BatchDefID 1 (ImageDir C:\img) and Orders ID 2. The one release setup, with
    ''' its Sep property, belongs to Invoices; three tests start from this.
    ''' </summary>
    Private Const cm_strSiteA As String =
        "INSERT INTO BatchDef (Name, ImageDir) VALUES ('Invoices', 'C:\img'), ('Orders', '');" &
        "INSERT INTO ReleaseSetup (BatchDefID, Name, ReleaseDir) VALUES (1, 'Text', 'C:\out');" &
        "INSERT INTO CustomProperty (ReleaseSetupID, Name, Value) VALUES (1, 'Sep', ',');"

    <Fact>
    Public Sub ExportPackUnpackAndImportCarryBatchClassesProfilesRightsAndFiles()
        Dim strA As String = Site("A")
        ' User jo (key 10) belongs to group Clerks (key 11), which holds a TableType 2 right on
        ' Invoices. AcisProfile East points at batch class 1, Invoices, and West at 2, Orders.
        Sql(cm_strSiteA &
            "INSERT INTO Profile (ProfileKey, IsGroup, UserID, Name) VALUES (10, 0, 'jo', 'Jo'), (11, 1, NULL, 'Clerks');" &
            "INSERT INTO ProfileMember VALUES (11, 10); INSERT INTO ProfileRights VALUES (11, 2, 'Invoices');" &
            "INSERT INTO AcisProfile (ProfileID, Name, AllBatchClasses) VALUES (10, 'East', 0), (11, 'West', 0);" &
            "INSERT INTO AcisProfileBatchClass VALUES (10, 1, 0, 1), (11, 2, 0, 1);")
        Directory.CreateDirectory(Path.Combine(strA, "AdminDB", "Scripts"))
        ' The class's script under AdminDB\Scripts must reach site B; the last assert reads it
        ' there.
        File.WriteAllText(Path.Combine(strA, "AdminDB", "Scripts", "Invoices.sbl"), "script")
        Dim strExport As String = Folder("export")
        Export(strExport, True, "Invoices")
        Dim strCab As String = Path.Combine(Folder("cabs"), "admin.cab")
        Dim oDb As KdoDatabase = OpenDb()
        Using oWork As Work = NewWork(oDb)
            oWork.DestinationDirectory = strExport
            ' Pack puts the export folder, given as DestinationDirectory, into one cab file.
            oWork.Pack(strCab)
        End Using
        oDb.Close()

        ' Site B has a batch class of its own; the import goes into batch class ID 2.
        Dim strB As String = Site("B")
        ' Local takes BatchDefID 1, so the imported Invoices must get 2.
        Sql("INSERT INTO BatchDef (Name) VALUES ('Local')")
        oDb = OpenDb()
        Using oWork As Work = NewWork(oDb)
            oWork.SourceDirectory = Folder("in")
            ' UnPack extracts into SourceDirectory, and PopFromSrc fills the list from that
            ' folder, so the unpack must come first. Count 1 shows the package holds Invoices
            ' alone.
            oWork.UnPack(strCab)
            ' The destination is site B's server path; the script file is copied there.
            oWork.DestinationDirectory = strB
            oWork.PopFromSrc()
            Assert.Equal(1, oWork.Count)
            Assert.Equal("Invoices", oWork.Item(0))
            oWork.ImportExportBatchClassData = True
            oWork.ImportExportUserProfile = True
            oWork.ImportExportKCNSProfile = True
            oWork.ImportBatchClassAssignmentData = True
            oWork.Transfer()
            Assert.Equal(2, oWork.GetNewBatchDefIDFromOldName("Invoices"))
            Assert.Equal({"Invoices"}, oWork.OldNameCollection.Cast(Of String)())
        End Using
        oDb.Close()

        Assert.Equal({"Local", "Invoices"}, Rows("SELECT Name FROM BatchDef ORDER BY BatchDefID"))
        ' The release setup and its custom property follow the new ID 2 with their values;
        ' ImageDir, Name, ReleaseDir and Value come from site A.
        Assert.Equal({"2|C:\img|Text|C:\out|Sep|,"}, Rows("SELECT b.BatchDefID || '|' || ImageDir || '|' || r.Name || '|' || ReleaseDir || '|' || c.Name || '|' || Value " &
                                                         "FROM BatchDef b JOIN ReleaseSetup r ON r.BatchDefID = b.BatchDefID JOIN CustomProperty c ON c.ReleaseSetupID = r.ReleaseSetupID"))
        ' The BatchDefID table links the name to the new ID.
        Assert.Equal({"Invoices"}, Rows("SELECT Name FROM BatchDefID WHERE OriginalBatchDefID = 2"))
        ' The group's right came with the rights file, Everyone's from the default group of new batch classes.
        Assert.Equal({"Clerks", "Everyone"}, Rows("SELECT p.Name FROM ProfileRights r JOIN Profile p ON p.ProfileKey = r.ProfileKey WHERE TableType = 2 AND RightID = 'Invoices' ORDER BY p.Name"))
        Assert.Equal({"jo"}, Rows("SELECT u.UserID FROM ProfileMember m JOIN Profile u ON u.ProfileKey = m.UserKey JOIN Profile g ON g.ProfileKey = m.GroupKey WHERE g.Name = 'Clerks'"))
        ' East's batch class came after the profiles; West's was not exported and is reported.
        Assert.Equal({"East|Invoices"}, Rows("SELECT p.Name || '|' || d.Name FROM AcisProfile p JOIN AcisProfileBatchClass c ON c.ProfileID = p.ProfileID JOIN BatchDef d ON d.BatchDefID = c.BatchClassID"))
        Assert.Contains("Warning: Check profiles: West", m_oMessages)
        Assert.DoesNotContain("Warning: Check profiles: East", m_oMessages)
        Assert.Equal("script", File.ReadAllText(Path.Combine(strB, "AdminDB", "Scripts", "Invoices.sbl")))
    End Sub

    ''' <summary>Imports every batch class of the folder as the mode says; answers the ID that Invoices maps to.</summary>
    Private Function ImportXml(strFolder As String, eMode As Work.TransferModes) As Integer
        Dim oDb As KdoDatabase = OpenDb()
        Try
            ' The Return runs inside Using and Try, so the Work is disposed and then the database
            ' is closed before the ID reaches the caller. A class that is not imported answers -1.
            Using oWork As Work = NewWork(oDb)
                oWork.SourceDirectory = strFolder
                oWork.TransferType = Work.TransferDirection.ImportFromXml
                oWork.TransferMode = eMode
                oWork.PopFromSrc()
                oWork.ImportExportBatchClassData = True
                oWork.Transfer()
                Return oWork.GetNewBatchDefIDFromOldName("Invoices")
            End Using
        Finally
            oDb.Close()
        End Try
    End Function

    <Fact>
    Public Sub TheTransferModeDecidesWhatBecomesOfABatchClassOfTheSameName()
        Site("A")
        Sql(cm_strSiteA)
        Dim strExport As String = Folder("export")
        Export(strExport, False, "Invoices")
        ' After the export, site A changes Invoices (ImageDir D:\new and an extra release setup,
        ' More), so each mode shows whether the exported values replace these.
        Sql("UPDATE BatchDef SET ImageDir = 'D:\new' WHERE BatchDefID = 1; INSERT INTO ReleaseSetup (BatchDefID, Name) VALUES (1, 'More')")

        ' CreateNewIfNotExist leaves the existing class as it is.
        Assert.Equal(-1, ImportXml(strExport, Work.TransferModes.CreateNewIfNotExist))
        Assert.Contains("Warning: The batch class Invoices exists and is not imported", m_oMessages)
        Assert.Equal({"D:\new"}, Rows("SELECT ImageDir FROM BatchDef WHERE Name = 'Invoices'"))

        ' DuplicateIfExist adds a copy named "Invoices (2)" under ID 3, the next free one after
        ' Invoices 1 and Orders 2, with the exported ImageDir.
        Assert.Equal(3, ImportXml(strExport, Work.TransferModes.DuplicateIfExist))
        Assert.Equal({"Invoices|D:\new", "Orders|", "Invoices (2)|C:\img"}, Rows("SELECT Name || '|' || ImageDir FROM BatchDef ORDER BY BatchDefID"))

        ' UpdateIfExist keeps ID 1 and puts back C:\img. The release setups are replaced: More is
        ' gone, and only Text with its Sep property remains.
        Assert.Equal(1, ImportXml(strExport, Work.TransferModes.UpdateIfExist))
        Assert.Equal({"1|C:\img"}, Rows("SELECT BatchDefID || '|' || ImageDir FROM BatchDef WHERE Name = 'Invoices'"))
        Assert.Equal({"Text"}, Rows("SELECT Name FROM ReleaseSetup WHERE BatchDefID = 1"))
        Assert.Equal({"Sep"}, Rows("SELECT c.Name FROM CustomProperty c JOIN ReleaseSetup r ON r.ReleaseSetupID = c.ReleaseSetupID WHERE BatchDefID = 1"))
    End Sub

    <Fact>
    Public Sub OneBatchClassIsExportedReadOnlyWithTheDefinitionBeside()
        Dim strServer As String = Site("A")
        Sql(cm_strSiteA)
        Dim strFile As String = Path.Combine(Folder("pub"), "00000001.xml")
        Dim oDb As KdoDatabase = OpenDb()
        Using oWork As Work = NewWork(oDb)
            oWork.SourceDirectory = Folder("src")
            oWork.DestinationDirectory = Path.Combine(m_strRoot, "pub")
            oWork.DestFile = strFile
            ' The 7 comes back as the root's BatchID attribute, and the 1 picks BatchDef Invoices.
            ' The file's DOCTYPE names ..\Admin.dtd, and Admin.dtd itself is written into
            ' SourceDirectory.
            oWork.XmlExportBatchClass(7, 1)
        End Using
        oDb.Close()

        Dim oRoot As XElement = XDocument.Load(strFile).Root
        Assert.Equal("7", oRoot.@BatchID)
        Assert.Equal("Invoices", oRoot.<BatchDef>.@Name)
        Assert.Equal("..\Admin.dtd", XDocument.Load(strFile).DocumentType.SystemId)
        Assert.True(New FileInfo(strFile).IsReadOnly)
        Assert.Contains("<!ELEMENT BatchDef (ReleaseSetup)*>", File.ReadAllText(Path.Combine(m_strRoot, "src", "Admin.dtd")))
    End Sub

    <Fact>
    Public Sub ATransferNeedsTheDatabaseAndAnOldAccessAdminDatabaseCannotBeOpened()
        Dim strServer As String = Site("A")
        Using oWork As New Work
            oWork.SourceDirectory = strServer
            oWork.DestinationDirectory = Folder("export")
            ' This Work was never given a database through SetDatabase, so Transfer throws.
            Assert.Equal("Database not initialized", Assert.ThrowsAny(Of Exception)(Sub() oWork.Transfer()).Message)
        End Using
        ' An old admin.mdb (ImportFromDB) stops at the data layer: Access files are not read here.
        Dim oDb As KdoDatabase = OpenDb()
        Using oWork As Work = NewWork(oDb)
            oWork.SourceDirectory = Folder("old")
            oWork.SourceFile = Path.Combine(m_strRoot, "old", "admin.mdb")
            oWork.TransferType = Work.TransferDirection.ImportFromDB
            ' PopFromSrc throws before any list is built.
            Assert.StartsWith("There is no database", Assert.ThrowsAny(Of Exception)(Sub() oWork.PopFromSrc()).Message)
        End Using
        oDb.Close()
        Err.Clear()   ' the errors raised stay in Mono's Err for the next Catch on this thread (see CapPdfTests)
    End Sub
End Class
