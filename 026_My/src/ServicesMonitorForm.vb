' Shows a window that polls capture services on a set of hosts over SNMP and lists their state,
' throughput and log messages. A timer drives the polling. Each pass through UpdateServices visits
' every host from GetHosts, and UpdateService reads that host's services. SetServiceInfo then adds
' or refreshes one ServiceItem row per service and host. UpdateGraph plots the batches-per-hour
' history of the checked rows. m_lUpdateCount tags every pass, so rows missed in the latest pass
' can be shown in red.
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.Xml

Public Class ServicesMonitorForm

    Private Const cm_nUpdateIntervalInSeconds As Integer = 60
    Private m_strHosts As List(Of String)
    Private m_lUpdateCount As Long
    ''' <summary>
    ''' Starting one interval in the past means the first timer tick already sees more than 60
    ''' seconds elapsed and polls at once.
    ''' </summary>
    Private m_dtmLastUpdate As DateTime = DateTime.Now.AddSeconds(-cm_nUpdateIntervalInSeconds)

    ''' <summary>
    ''' Sorts list rows by the clicked column. When both cells parse as integers they compare as
    ''' numbers, with larger values first in the default order; otherwise they compare as strings.
    ''' </summary>
    Class ListViewItemComparer
        Implements IComparer
        Private m_nCol As Integer = 0
        Private m_nOrder As Integer = 1
        Public Sub New()
        End Sub

        Public Property Column() As Integer
            Get
                Return m_nCol
            End Get
            Set(ByVal value As Integer)
                ' Setting the same column again flips the sort direction, and a new column resets
                ' it. Because m_nCol starts at 0, the first click on column 0 already reverses the
                ' order.
                If m_nCol = value Then
                    m_nOrder *= -1
                Else
                    m_nOrder = 1
                End If

                m_nCol = value
            End Set
        End Property
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim strX As String = DirectCast(x, ListViewItem).SubItems(m_nCol).Text
            Dim strY As String = DirectCast(y, ListViewItem).SubItems(m_nCol).Text

            Dim nValueX, nValueY As Integer
            If Integer.TryParse(strX, nValueX) And Integer.TryParse(strY, nValueY) Then
                If nValueX > nValueY Then
                    Return -1 * m_nOrder
                ElseIf nValueX < nValueY Then
                    Return m_nOrder
                Else
                    Return 0
                End If
            Else
                Return String.Compare(strX, strY) * m_nOrder
            End If

        End Function

    End Class

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        m_strHosts = GetHosts()

        lstServices.ListViewItemSorter = New ListViewItemComparer

        UpdateGraph()
    End Sub

    Private Sub UpdateService(ByVal strHost As String)
        ' One SNMP session is opened per host, and Finally closes it even when a query throws.
        Dim oSnmp As New GaltarixCaptureSnmp
        oSnmp.Open(strHost)
        Try
            Dim nServiceId As UInteger
            Dim oServiceAppMap As Hashtable = New Hashtable
            Dim strAppIndex As String

            ' Builds a lookup from service ID to the application index that the per-application
            ' queries need. Hashtable.Add throws if the same ID appears twice.
            For Each kvp As KeyValuePair(Of String, Object) In oSnmp.GetServiceIndexMap
                nServiceId = CUInt(kvp.Value)
                strAppIndex = oSnmp.GetAppIndexFromKey(kvp.Key)

                oServiceAppMap.Add(nServiceId, strAppIndex)
            Next

            For Each oCaptureService As GaltarixCaptureSnmp.CaptureServiceInfo In oSnmp.GetServiceList
                Dim nBatchesCompleted As Integer = 0
                Dim nUpTimeTicks As Integer = 0
                Dim colMessages As SortedList(Of DateTime, String) = Nothing

                ' A service with no mapped application index is still listed, with zero batches,
                ' zero uptime and no messages.
                If oServiceAppMap.ContainsKey(oCaptureService.ServiceIndexMap) Then
                    strAppIndex = CStr(oServiceAppMap(oCaptureService.ServiceIndexMap))

                    nBatchesCompleted = oSnmp.GetBatchesCompleted(strAppIndex)
                    nUpTimeTicks = oSnmp.GetUpTimeTicks(strAppIndex)
                    colMessages = oSnmp.GetLogEntries(strAppIndex)
                End If

                SetServiceInfo(oCaptureService.ServiceName, oSnmp.GetSystemName, oCaptureService.ServiceState, nBatchesCompleted, nUpTimeTicks, colMessages)
            Next
        Finally
            oSnmp.Close()
        End Try

        ' If nothing is checked, the first row is checked so the graph has a line to show.
        If (lstServices.CheckedItems.Count = 0 And lstServices.Items.Count > 0) Then
            lstServices.Items(0).Checked = True
        End If

        UpdateGraph()
    End Sub

    Private Sub SetServiceInfo(ByVal strName As String, ByVal strHost As String, ByVal strState As String, ByVal nBatchesCompleted As Integer, ByVal nUpTimeTicks As Integer, ByVal strMessages As SortedList(Of DateTime, String))
        Dim oAscentService As New ServiceItem(strName, strHost)
        ' Items.Find matches on the item key, and several hosts can report a service with the same
        ' name, so IsSame must also confirm the host before a row is reused.
        Dim cFoundItems() As ListViewItem = lstServices.Items.Find(oAscentService.Name, False)
        If cFoundItems.Length = 0 Then
            lstServices.Items.Add(oAscentService)
            lstServices.CheckBoxes = True
        Else

            Dim bFound As Boolean = False
            For Each cFoundItem As ServiceItem In cFoundItems
                If cFoundItem.IsSame(strName, strHost) Then
                    oAscentService = cFoundItem
                    bFound = True
                    Exit For
                End If
            Next
            If Not bFound Then
                lstServices.Items.Add(oAscentService)
            End If
        End If

        Debug.WriteLine(strName & " " & nBatchesCompleted & " (" & nUpTimeTicks & " ticks)")
        oAscentService.Update(m_lUpdateCount, strState, nBatchesCompleted, nUpTimeTicks, strMessages)

        ' Remove the first item from the list if we have more entries
        If oAscentService.BatchesPerHourList.Count > Me.graphBatches.XMaxValue Then
            oAscentService.BatchesPerHourList.RemoveAt(0)
        End If

    End Sub

    Private Function GetHosts() As List(Of String)
        Dim cHostNames As New List(Of String)

        Dim strConfigFile As String = String.Empty
        ' Exactly one command-line argument is taken as the config path; any other count falls
        ' back to the registry.
        If My.Application.CommandLineArgs.Count = 1 Then
            ' Specify path on the command line.
            strConfigFile = My.Application.CommandLineArgs(0)
        Else
            ' Look up path in the Registry
            Dim sKeyPath = "Software\Galtarix Image Products\Ascent Capture\3.0"
            Dim oKey As RegistryKey = Registry.LocalMachine.OpenSubKey(sKeyPath)
            If Not oKey Is Nothing Then
                ' Builds the path as ServerPath\Config\ACConfig.xml.
                strConfigFile = IO.Path.Combine(CStr(oKey.GetValue("ServerPath")), "Config")
                strConfigFile = IO.Path.Combine(strConfigFile, "ACConfig.xml")
                oKey.Close()
            End If
        End If


        ' An empty path yields an empty host list, and UpdateServices reports that on its first
        ' pass.
        If strConfigFile.Length > 0 Then
            Dim xd As New XmlDocument()
            ' With no resolver, loading the document does not fetch external entities or DTDs.
            xd.XmlResolver = Nothing
            xd.Load(strConfigFile)

            Dim xnl As XmlNodeList
            xnl = xd.SelectNodes("//Workstation")
            'look at each workstation node for Host attributes
            Dim xn As XmlNode
            'walk the list
            Dim xa As XmlAttribute
            Dim strValue As String
            ' Every Workstation element anywhere in the document is checked. Repeated Host values
            ' are kept only once, so each host is queried once per pass.
            For Each xn In xnl
                xa = xn.Attributes.ItemOf("Host")
                If xa IsNot Nothing Then
                    strValue = xa.Value
                    'create an item for this entry
                    'only add if it is unique
                    If cHostNames.Contains(strValue) = False Then
                        cHostNames.Add(strValue)
                    End If
                End If 'end if a is not nothing
            Next
        End If

        Return cHostNames

    End Function

    Private Sub timerUpdateServices_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateServices.Tick
        Dim tsFromLastUpdate As TimeSpan = DateTime.Now - m_dtmLastUpdate

        ' The timer fires every second once reset, but polling runs only after more than
        ' cm_nUpdateIntervalInSeconds have passed since the last pass.
        If tsFromLastUpdate.TotalSeconds > cm_nUpdateIntervalInSeconds Then

            ' We have to disable the timer here because UpdateServices will check the Application message queue
            ' And any pending messages will reenter this call and cause m_dtmLastUpdate to be reset before the second call
            ' returns and causes UpdateServices to be called again
            timerUpdateServices.Enabled = False

            Try
                UpdateServices()
            Finally
                ' The timer is re-armed only while the form is not disposed. UpdateServices can
                ' close the form, and DoEvents can let it be disposed during the pass.
                If Not (m_bDisposed) Then
                    timerUpdateServices.Interval = 1000
                    timerUpdateServices.Enabled = True
                End If
            End Try
            If m_bDisposed Then
                Return
            End If
        End If

        tsFromLastUpdate = DateTime.Now - m_dtmLastUpdate
        ' Shows the time since the last pass as minutes:seconds; for example, 125 seconds gives
        ' "02:05".
        StatusLabelTime.Text = String.Format("{0:00}:{1:00}", Math.Floor(tsFromLastUpdate.TotalMinutes), tsFromLastUpdate.Seconds)

    End Sub

    Private Sub UpdateServices()
        ' On the first pass, no configured hosts means monitoring was never set up, so the form
        ' tells the user and closes.
        If m_lUpdateCount = 0 And m_strHosts.Count = 0 Then
            MessageBox.Show(Me, "Monitoring has not been installed." & Environment.NewLine & "Run Install_Monitoring.cmd on stations with services you want to monitor.", Me.Text)
            Me.Close()
            Return
        End If

        m_dtmLastUpdate = DateTime.Now
        m_lUpdateCount += 1

        ' This is the count for the current pass. Rows updated during it should report a
        ' LastUpdate at least this large.
        Dim lOldUpdateCount As Long = m_lUpdateCount

        ' The original status text is saved and put back after each host so the per-host
        ' "Querying" text does not remain.
        Dim strStatus As String = StatusLabel.Text

        Dim bErrorFound As Boolean = False
        For Each strHost As String In m_strHosts
            Try
                StatusLabel.Text = "Querying services on " & strHost
                Me.Cursor = Cursors.WaitCursor
                ' Lets the form repaint before the blocking SNMP calls. It is also why the timer
                ' is disabled while a pass runs.
                Application.DoEvents()
                UpdateService(strHost)
            Catch ex As ApplicationException
                bErrorFound = True
                Dim strError As String = String.Format("Error updating data for {0}.{1}{2}", strHost, Environment.NewLine, ex.Message)
                If Not (m_bDisposed) Then
                    MessageBox.Show(Me, strError, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Finally
                StatusLabel.Text = strStatus
                Me.Cursor = Cursors.Default
            End Try
        Next

        If lstServices.Items.Count = 0 And Not bErrorFound Then
            StatusLabel.Text = "No services have been found. You must install the services that you want to monitor."
        Else
            StatusLabel.Text = "Select services from the grid to display batches per hour in the graph."
        End If

        ' Mark services as In Active if they were not found on the host or they are off line
        For Each oAscentService As ServiceItem In lstServices.Items
            ' Rows not refreshed in this pass turn red. For example, on pass 3 a row whose
            ' LastUpdate is still 2 was not reported by any host.
            If oAscentService.LastUpdate >= lOldUpdateCount Then
                oAscentService.ForeColor = Color.Black
            Else
                oAscentService.ForeColor = Color.Red
            End If
        Next
    End Sub

    Private Sub lstServices_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles lstServices.PreviewKeyDown
        If e.KeyCode = Keys.F5 Then
            ' F5 forces a pass at once, regardless of the timer interval.
            UpdateServices()
        End If
    End Sub

    Private Sub lstServices_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles lstServices.ItemChecked
        UpdateGraph()
    End Sub

    Private Sub UpdateGraph()
        Dim bHasCheckedEntry As Boolean = (lstServices.CheckedItems.Count > 0)
        ' The graph's lines are rebuilt from scratch when nothing is checked or the line count no
        ' longer matches the checked rows. Otherwise the existing lines are reused by index.
        If Not (bHasCheckedEntry) Or lstServices.CheckedItems.Count <> graphBatches.Lines.Count Then
            graphBatches.Lines.Clear()
        End If

        If (bHasCheckedEntry) Then
            For nLineIndex As Integer = 0 To lstServices.CheckedItems.Count - 1
                Dim oLine As ServiceItem = DirectCast(lstServices.CheckedItems(nLineIndex), ServiceItem)

                ' Adds lines only as needed so that index nLineIndex exists before it is assigned.
                If graphBatches.Lines.Count - 1 < nLineIndex Then
                    graphBatches.Lines.Add(New LineItem)
                End If

                graphBatches.Lines(nLineIndex).Legend = oLine.Name
                ' The line is given the row's history list itself. Later updates and trims to that
                ' list show up the next time the chart is rebuilt.
                graphBatches.Lines(nLineIndex).Values = oLine.BatchesPerHourList
            Next
        End If

        graphBatches.RebuildChart()
    End Sub

    Private Sub lstServices_ItemMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemMouseHoverEventArgs) Handles lstServices.ItemMouseHover
        Dim oSeriveItem As ServiceItem = DirectCast(e.Item, ServiceItem)
        ' The tooltip is set on the whole list, so it shows the messages of whichever row was
        ' hovered last.
        ToolTip1.SetToolTip(lstServices, oSeriveItem.LastMessages)
    End Sub

    Private Sub lstServices_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstServices.DoubleClick

        If lstServices.SelectedItems.Count = 1 Then
            Dim oSeriveItem As ServiceItem = DirectCast(lstServices.SelectedItems(0), ServiceItem)
            Dim strMessage As String = oSeriveItem.LastMessages
            If String.IsNullOrEmpty(strMessage) Then
                strMessage = "No messages to display."
            End If
            MessageBox.Show(Me, strMessage, oSeriveItem.Name)
        End If
    End Sub

    Private Sub lstServices_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstServices.ColumnClick
        ' Reuses the comparer set in OnLoad, so repeated clicks on one column toggle its
        ' direction.
        Dim oComparer As ListViewItemComparer = DirectCast(lstServices.ListViewItemSorter, ListViewItemComparer)

        oComparer.Column = e.Column
        lstServices.Sort()
    End Sub
End Class
