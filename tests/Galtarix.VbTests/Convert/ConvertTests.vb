Imports System.IO
Imports System.Xml.Linq
Imports Galtarix.IDorvolinDb
Imports Galtarix.IKdoLib

''' <summary>
''' 015's upgrade of the previous version (Convert.exe, as 012 starts it: unattended, silent, no
''' login) on a capture site of its own whose ACConfig names version 9.0 as the previous one.
''' </summary>
Public Class ConvertTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each Fact, so every test gets a capture site of
    ''' its own, and Dispose hands that site back when the test ends.
    ''' </summary>
    Private ReadOnly m_oSite As New CaptureSite

    ''' <summary>
    ''' Lays out the folders the converter reads and writes: Config for ACConfig.xml, Logs for
    ''' Convert.log (which Log reads), and PubTypes\00000001.pub, where the first test plants the
    ''' published batch class file.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Path.Combine(m_oSite.ServerPath, "Config"))
        Directory.CreateDirectory(Path.Combine(m_oSite.ServerPath, "Logs"))
        Directory.CreateDirectory(Path.Combine(m_oSite.ServerPath, "PubTypes", "00000001.pub"))
        File.WriteAllText(Path.Combine(m_oSite.ServerPath, "Config", "ACConfig.xml"), "<ACConfig><PreviousVersion>9.0</PreviousVersion></ACConfig>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSite.Dispose()
    End Sub

    Private Sub Sql(strSql As String)
        ' The admin SQL runs in a separate host process; asserting its exit code makes a bad setup
        ' statement fail the test here rather than at a later assert.
        Assert.Equal(0, m_oSite.Run("Galtarix.DataHost", "sql", "admin", strSql))
    End Sub

    ''' <summary>
    ''' Reads the first column of each row as a string, through a database opened with OpenOldAdmin
    ''' at the CURRENT version; an empty result gives an empty list.
    ''' </summary>
    Private Function Rows(strSql As String) As List(Of String)
        Dim oDb As New KdoDatabase
        oDb.OpenOldAdmin(m_oSite.ServerPath, ACVersionsEnum.CURRENT)
        Dim oRows As New List(Of String)
        Dim oRs As KdoRecordset = oDb.OpenRecordset(strSql)
        While Not oRs.EOF
            oRows.Add(oRs.FieldValueString(0))
            oRs.MoveNext()
        End While
        oDb.Close()
        Return oRows
    End Function

    Private Function Log() As String
        ' Throws if the converter never wrote the log, which is why the status-file test checks
        ' with File.Exists instead.
        Return File.ReadAllText(Path.Combine(m_oSite.ServerPath, "Logs", "Convert.log"))
    End Function

    <Fact>
    Public Sub UpdatesTheSchemaExportsThePublishedBatchClassesAndConvertsTheFilters()
        ' Schema version 90 is before the converter's 100. The two Invoices rows are the edited
        ' copy (ID 1) and the published copy (ID 2), linked in BatchDefID, and Draft was never
        ' published. The old filters give jo two classes under process 3 and give al one class
        ' under process 7.
        Sql("UPDATE DatabaseVars SET DatabaseVersion = 90; INSERT INTO BatchDef (Name, ImageDir) VALUES ('Invoices', 'C:\edit'), ('Invoices', 'C:\pub'), ('Draft', '');" &
            "INSERT INTO BatchDefID (OriginalBatchDefID, PublishedBatchDefID, Name, LastPublished) VALUES (1, 2, 'Invoices', '2026-01-01'), (3, NULL, 'Draft', NULL);" &
            "INSERT INTO BatchClassFilter VALUES ('jo', 'Invoices', 3), ('jo', 'Orders', 3), ('al', 'Invoices', 7)")
        Dim strPublished As String = Path.Combine(m_oSite.ServerPath, "PubTypes", "00000001.pub", "00000001.xml")
        ' The stale content and the read-only attribute show that the converter rewrites the
        ' published file in spite of both.
        File.WriteAllText(strPublished, "<old/>")
        File.SetAttributes(strPublished, FileAttributes.ReadOnly)

        Assert.Equal(0, m_oSite.Run("Convert", "/a", "/s", "/i"))

        Assert.EndsWith("Conversion completed successfully with 0 warning(s) and 0 error(s)." & vbCrLf, Log())
        Assert.Equal({"100"}, Rows("SELECT DatabaseVersion FROM DatabaseVars"))
        Dim oPublished As XDocument = XDocument.Load(strPublished)
        Assert.Equal("..\Admin.dtd", oPublished.DocumentType.SystemId)
        ' The rewritten file carries the published row's ImageDir, C:\pub, and not the edited
        ' row's C:\edit.
        Assert.Equal("C:\pub", oPublished.Root.<BatchDef>.@ImageDir)
        Assert.True(File.Exists(Path.Combine(m_oSite.ServerPath, "PubTypes", "Admin.dtd")))
        ' Each row is cut at "|default|", which is 9 characters long. The part before it stays as
        ' is, and the Value texts of the XML after it are joined with commas. For example,
        ' "jo|3|default|<..><Value>Invoices</Value><Value>Orders</Value>.." becomes
        ' "jo|3|Invoices,Orders". So jo's two old rows become one filter.
        Assert.Equal({"al|7|Invoices", "jo|3|Invoices,Orders"},
                     Rows("SELECT UserID || '|' || ProcessID || '|' || FilterID || '|' || BatchFilter FROM BatchFilter ORDER BY UserID").
                     Select(Function(s) s.Substring(0, s.IndexOf("|default|")) & "|" & String.Join(",", XDocument.Parse(s.Substring(s.IndexOf("|default|") + 9)).Descendants("Value").Select(Function(v) v.Value))))
        Assert.True(File.Exists(Path.Combine(m_oSite.ServerPath, "AdminDB", "BatchCat.xml")))
        Assert.False(File.Exists(Path.Combine(m_oSite.ServerPath, "AdminDB", "AdminLK.sem")))

        ' Filters are converted once: a second run finds BatchFilter rows and leaves them.
        Sql("DELETE FROM BatchFilter WHERE UserID = 'al'")
        ' The schema is already at 100 here, so this run also shows that a rerun on a current
        ' database still exits with 0.
        Assert.Equal(0, m_oSite.Run("Convert", "/a", "/s", "/i"))
        Assert.Equal({"jo"}, Rows("SELECT UserID FROM BatchFilter"))
    End Sub

    <Fact>
    Public Sub ADatabaseOfALaterVersionEndsTheConversionWithOneError()
        Sql("UPDATE DatabaseVars SET DatabaseVersion = 110")
        ' The later version fails only inside the log: the exit code is still 0, and
        ' DatabaseVersion stays at 110.
        Assert.Equal(0, m_oSite.Run("Convert", "/a", "/s", "/i"))
        Assert.Contains("Error 5 - The database's schema version 110 is later than this version's (100)", Log())
        Assert.Contains("Conversion completed unsuccessfully with 0 warning(s) and 1 error(s).", Log())
        Assert.Equal({"110"}, Rows("SELECT DatabaseVersion FROM DatabaseVars"))
    End Sub

    <Fact>
    Public Sub TheKtmUpgradeWritesItsStatusFile()
        Dim strStatus As String = Path.Combine(m_oSite.Folder, "status.txt")
        ' The status goes to the named file in the site folder, outside ServerPath, and no
        ' Convert.log is written.
        Assert.Equal(0, m_oSite.Run("Convert", "/KTMUpgrade", "/logfile:\""" & strStatus & "\""", "/logStatus"))
        ' The status file ends its lines with LF alone, while Convert.log ends with CRLF.
        Assert.Equal("Status = 0" & vbLf & "Message = SUCCESS" & vbLf, File.ReadAllText(strStatus))
        Assert.False(File.Exists(Path.Combine(m_oSite.ServerPath, "Logs", "Convert.log")))
    End Sub
End Class
