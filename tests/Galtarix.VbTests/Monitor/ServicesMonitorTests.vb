Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' 026's monitor of the capture services: its window polls the hosts of ACConfig.xml over SNMP
''' (the mgmtapi/snmpapi stand-ins) and here reads the agent stand-in (stubs/SnmpAgent) on a free port.
''' </summary>
Public Class ServicesMonitorTests
    Implements IDisposable

    ''' <summary>
    ''' The common OID prefix of the tables written below; the tests append column and index
    ''' suffixes to it.
    ''' </summary>
    Private Const Capture As String = ".1.3.6.1.4.1.21812.3.1.1.1.2.3"
    ''' <summary>
    ''' The agent reads this temp file as its table of values, one "OID type value" per line;
    ''' Dispose deletes it.
    ''' </summary>
    Private ReadOnly m_strValues As String = Path.GetTempFileName()
    Private ReadOnly m_oAgent As Process
    Private ReadOnly m_strConfig As String
    Private ReadOnly m_strSaved As String

    Public Sub New()
        ' Service 7 (process 100) is application 100.1; service 8 (process 200) has no application.
        ' Application 1's log: 12:00 at +02:00 is 10:00 UTC, before the two entries of 11:00 UTC.
        File.WriteAllLines(m_strValues, {
            ".1.3.6.1.2.1.1.5.0 string station1",
            Capture & ".5.1.2.100.7 string Import Connector",
            Capture & ".5.1.3.100.7 string Running",
            Capture & ".5.1.2.200.8 string PDF Generator",
            Capture & ".5.1.3.200.8 string Stopped",
            Capture & ".2.1.10.100.1 integer 7",
            Capture & ".2.1.2.100.1 timeticks 180000",
            Capture & ".2.1.5.100.1 counter 30",
            Capture & ".3.1.2.1.1 octet 07 E6 03 01 0B 00 00 00",
            Capture & ".3.1.3.1.1 string Batch 12 imported",
            Capture & ".3.1.2.1.2 octet 07 E6 03 01 0C 00 00 00 2B 02 00",
            Capture & ".3.1.3.1.2 string Batch 11 imported",
            Capture & ".3.1.2.1.3 octet 07 E6 03 01 0B 00 00 00",
            Capture & ".3.1.3.1.3 string Batch 13 imported"})
        ' The agent runs under mono from two folders above the test binaries. Its output is
        ' redirected so that its first line can be read.
        Dim oStart As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "SnmpAgent.exe") & """ """ & m_strValues & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' Port 0 lets the agent choose a free port. ReadLine waits for its first line, whose last
        ' word is the port, and this process's GALTARIX_SNMP_PORT then points the code under test
        ' at it.
        oStart.EnvironmentVariables("GALTARIX_SNMP_PORT") = "0"
        m_oAgent = Process.Start(oStart)
        ' "SNMP agent on UDP port <n>" once it answers.
        Environment.SetEnvironmentVariable("GALTARIX_SNMP_PORT", m_oAgent.StandardOutput.ReadLine().Split(" "c).Last())
        Using oKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Galtarix Image Products\Ascent Capture\3.0")
            m_strConfig = Path.Combine(CStr(oKey.GetValue("ServerPath")), "Config", "ACConfig.xml")
        End Using
        Directory.CreateDirectory(Path.GetDirectoryName(m_strConfig))
        ' The config found is kept; m_strSaved stays Nothing when there was none, and Dispose then
        ' deletes the file instead of rewriting it.
        If File.Exists(m_strConfig) Then m_strSaved = File.ReadAllText(m_strConfig)
        ' Two Workstation elements name the same host and one names none; the first test expects
        ' the host once and the empty one skipped.
        File.WriteAllText(m_strConfig, "<ACConfig><Workstation Host='127.0.0.1'/><Workstation/><Workstation Host='127.0.0.1'/></ACConfig>")
    End Sub

    Private Shared Function Rows(oList As ListView) As List(Of String)
        ' Each item's subitems, the item's own text first, joined with "|".
        Return oList.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToList()
    End Function

    <Fact>
    Public Sub ListsTheServicesOfEachHostWithStateRateAndLastMessageAndGraphsTheChecked()
        Using oDialogs As New Dialogs, oForm As New ServicesMonitorForm
            oForm.Show()
            Dim oList As ListView = Dialogs.Find(Of ListView)(oForm, "lstServices")
            Dim dtEnd As DateTime = DateTime.Now.AddSeconds(20)
            ' DoEvents processes the form's pending messages on this thread while the test waits
            ' up to 20 seconds for two services. If time runs out, the next assert fails with what
            ' is shown.
            While oList.Items.Count < 2 AndAlso DateTime.Now < dtEnd
                Application.DoEvents()
            End While

            ' The host is listed once, the workstation without a host not at all.
            Assert.Equal({"Import Connector|station1|60|Running|Batch 13 imported", "PDF Generator|station1|0|Stopped|"}, Rows(oList))
            Dim oService As ServiceItem = DirectCast(oList.Items(0), ServiceItem)
            Assert.True(oService.Checked)
            ' Each CRLF line is cut after its first double space, which leaves the message text;
            ' the lines come in time order, 11, 12, 13.
            Assert.Equal({"Batch 11 imported", "Batch 12 imported", "Batch 13 imported"}, oService.LastMessages.Split({vbCrLf}, StringSplitOptions.None).Select(Function(s) s.Substring(s.IndexOf("  ") + 2)))

            Dim oGraph As LineGraph = Dialogs.Find(Of LineGraph)(oForm, "graphBatches")
            Assert.Equal("Import Connector - station1", oGraph.Lines.Single().Legend)
            Dim aoPoints() As Point = oGraph.Lines(0).Points
            Assert.Equal(2, aoPoints.Length)
            ' Only the checked service is graphed. Its rates so far are 0 and then 60, so the
            ' second point lies further right and, with smaller Y, higher up.
            Assert.True(aoPoints(1).X > aoPoints(0).X AndAlso aoPoints(1).Y < aoPoints(0).Y)
            Assert.InRange(aoPoints(1).Y, 0, oGraph.Height)
            ' No message box appeared during the run.
            Assert.Empty(oDialogs.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub AHostThatFailsIsReportedAndItsServicesTurnRed()
        Using oDialogs As New Dialogs, oForm As New ServicesMonitorForm
            oForm.Show()
            Dim oList As ListView = Dialogs.Find(Of ListView)(oForm, "lstServices")
            Dim dtEnd As DateTime = DateTime.Now.AddSeconds(20)
            While oList.Items.Count < 2 AndAlso DateTime.Now < dtEnd
                Application.DoEvents()
            End While
            Assert.Equal(Color.Black, oList.Items(1).ForeColor)

            m_oAgent.Kill()
            m_oAgent.WaitForExit()
            ' After the agent is gone, calling UpdateServices through reflection makes the next
            ' poll happen at once instead of waiting. Both workstations name the same host, yet
            ' one message is reported.
            oForm.GetType().GetMethod("UpdateServices", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oForm, Nothing)

            Assert.Equal("Error updating data for 127.0.0.1." & Environment.NewLine & "The request timed-out.", oDialogs.Messages.Single())
            Assert.Equal({Color.Red, Color.Red}, oList.Items.Cast(Of ListViewItem).Select(Function(i) i.ForeColor))
        End Using
    End Sub

    <Fact>
    Public Sub TheRateRunsOverTheLastSamplesAndStartsAgainWhenTheCountersDo()
        Dim oItem As New ServiceItem("Import Connector", "station1")
        ' The rate is the counter's increase per hour of ticks: 30 batches in 180000 ticks (half
        ' an hour) give 60.
        oItem.Update(1, "Running", 30, 180000, Nothing)
        Assert.Equal("60", oItem.SubItems(2).Text)
        ' 100 more batches in the next hour (360000 ticks).
        oItem.Update(2, "Running", 130, 540000, Nothing)
        Assert.Equal("100", oItem.SubItems(2).Text)
        ' A restarted service: 5 batches in its first 6 minutes.
        oItem.Update(3, "Running", 5, 36000, Nothing)
        Assert.Equal("50", oItem.SubItems(2).Text)
        ' An unchanged counter and tick count give 0.
        oItem.Update(4, "Running", 5, 36000, Nothing)
        Assert.Equal("0", oItem.SubItems(2).Text)
        ' The list starts with a 0 ahead of the four rates.
        Assert.Equal(New Single() {0, 60, 100, 50, 0}, oItem.BatchesPerHourList)
    End Sub

    <Fact>
    Public Sub ColumnsSortNumbersLargestFirstAndTextAToZAndTurnOnASecondClick()
        Dim oComparer As New ServicesMonitorForm.ListViewItemComparer
        Dim oA As New ListViewItem({"b", "9"}), oB As New ListViewItem({"a", "10"})
        ' Column 1 compares numbers, largest first, so 10 sorts before 9. Column 0 compares text A
        ' to Z, so "b" follows "a". Setting the same column again reverses the order.
        oComparer.Column = 1
        Assert.True(oComparer.Compare(oA, oB) > 0)
        oComparer.Column = 0
        Assert.True(oComparer.Compare(oA, oB) > 0)
        oComparer.Column = 0
        Assert.True(oComparer.Compare(oA, oB) < 0)
    End Sub

    <Fact>
    Public Sub SnmpReadsAnOctetStringWholeAndWalksColumnsOfDifferentLengthsToTheirEnds()
        Using oSnmp As New Snmp
            ' The agent is reached on the port set in the constructor.
            oSnmp.Open("127.0.0.1", "public")
            ' The whole octet string comes back as the ASCII bytes of the agent's value.
            Assert.Equal(System.Text.Encoding.ASCII.GetBytes("station1"), CType(oSnmp.GetValue(".1.3.6.1.2.1.1.5.0"), Byte()))

            ' The index map column has one row, the log's message column three.
            Dim astrRoots As New List(Of String) From {Capture & ".2.1.10", Capture & ".3.1.3"}
            ' astrNext starts as Nothing and is passed back on each call.
            Dim astrNext As List(Of String) = Nothing
            Dim astrNames As New List(Of String)
            Do
                Dim oValues As List(Of KeyValuePair(Of String, Object)) = oSnmp.GetNextValues(astrRoots, astrNext)
                ' The loop ends only when a call returns no pairs. The one-row column ending early
                ' does not stop the walk of the three-row column.
                If oValues.Count = 0 Then Exit Do
                astrNames.AddRange(oValues.Select(Function(p) p.Key))
            Loop
            Assert.Equal({Capture & ".2.1.10.100.1", Capture & ".3.1.3.1.1", Capture & ".3.1.3.1.2", Capture & ".3.1.3.1.3"}, astrNames)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The agent may already be gone, since the failing-host test kills it.
        If Not m_oAgent.HasExited Then m_oAgent.Kill()
        m_oAgent.Dispose()
        File.Delete(m_strValues)
        If m_strSaved Is Nothing Then File.Delete(m_strConfig) Else File.WriteAllText(m_strConfig, m_strSaved)
    End Sub
End Class
