''' <summary>
''' Shows one monitored service as a list-view row (name, host, batches per hour, state, latest
''' message) and turns raw counters into a rate. Each Update passes the current batch count and
''' uptime; CalculateAverageBatchesPerHour keeps a short sample history and divides the batch
''' increase by the uptime increase since the oldest kept sample. The result is shown rounded and
''' appended to BatchesPerHourList.
''' </summary>
Public Class ServiceItem
    Inherits System.Windows.Forms.ListViewItem

#Region "Constants"
    ''' <summary>
    ''' SNMP TimeTicks are hundredths of a second, so one hour is 360000 ticks.
    ''' </summary>
    Private Const cm_dSnmpTicksPerHour As Double = 60 * 60 * 100
#End Region

#Region "Enums"
    ''' <summary>
    ''' Values index SubItems; index 0 is the item's own Text, the service name.
    ''' </summary>
    Private Enum SubColumns
        HostName = 1
        BatchesPerHour = 2
        State = 3
        Message = 4
    End Enum
#End Region

#Region "Attributes"
    Private m_lBatchesCompleted As New List(Of Long)
    Private m_lUpTimes As New List(Of Long)
    Private m_fBatchesPerHour As New List(Of Single)
    Private m_strMessages As Generic.SortedList(Of DateTime, String)
    Private m_lLastUpdate As Long
#End Region

#Region "Properties"

    Public ReadOnly Property BatchesPerHourList() As List(Of Single)
        Get
            Return m_fBatchesPerHour
        End Get
    End Property


    Public ReadOnly Property LastMessages() As String

        Get
            Dim strReturn As String = String.Empty

            If Not m_strMessages Is Nothing Then

                For Each kvp As KeyValuePair(Of DateTime, String) In m_strMessages

                    If strReturn.Length > 0 Then strReturn &= ControlChars.CrLf
                    strReturn &= kvp.Key.ToLongTimeString & "  " & kvp.Value

                Next
            End If

            Return strReturn
        End Get

    End Property

    Public ReadOnly Property LastUpdate()
        Get
            Return m_lLastUpdate
        End Get
    End Property

#End Region

#Region "Methods"
    Public Sub New(ByVal strName As String, ByVal strHost As String)

        Me.Name = strName & " - " & strHost
        MyBase.Text = strName

        MyBase.SubItems.Add(strHost)
        MyBase.SubItems.Add(0)
        MyBase.SubItems.Add(String.Empty)
        MyBase.SubItems.Add(String.Empty)

        m_fBatchesPerHour.Add(0)
    End Sub

    Public Sub Update( _
        ByVal lUpdate As Long, _
        ByVal strState As String, _
        ByVal nBatchesCompleted As Integer, _
        ByVal nUpTimeTicks As Integer, _
        ByVal strMessages As Generic.SortedList(Of DateTime, String))

        Dim fAverage As Single = CalculateAverageBatchesPerHour(nBatchesCompleted, nUpTimeTicks)

        m_lLastUpdate = lUpdate

        Me.ForeColor = Color.Black

        Me.SubItems(SubColumns.BatchesPerHour).Text = Math.Round(fAverage)
        Me.SubItems(SubColumns.State).Text = strState
        ' The column shows the message with the latest timestamp; an empty or missing list leaves
        ' both the column and m_strMessages unchanged.
        If Not strMessages Is Nothing AndAlso strMessages.Count > 0 Then Me.SubItems(SubColumns.Message).Text = strMessages.Values(strMessages.Count - 1)

        If Not strMessages Is Nothing AndAlso strMessages.Count > 0 Then
            m_strMessages = strMessages
        End If

        m_fBatchesPerHour.Add(fAverage)

    End Sub

    Private Function CalculateAverageBatchesPerHour(ByVal lBatchesCompleted As Long, ByVal nUpTimeTicks As Integer) As Single

        ' A stored sample with higher uptime or batch count than the new one means the counters
        ' restarted, so it is dropped and the rate starts over from the new reading.
        For n As Integer = m_lUpTimes.Count - 1 To 0 Step -1

            If m_lUpTimes(n) > nUpTimeTicks Or m_lBatchesCompleted(n) > lBatchesCompleted Then
                m_lBatchesCompleted.RemoveAt(n)
                m_lUpTimes.RemoveAt(n)
            End If
        Next

        m_lBatchesCompleted.Add(lBatchesCompleted)
        m_lUpTimes.Add(nUpTimeTicks)

        Dim dDeltaHours As Double
        Dim fReturn As Single

        ' Example: a first sample of 720000 ticks and 100 batches gives 100 / 2 = 50 per hour; a
        ' next sample of 1080000 ticks and 160 batches gives 60 / 1 = 60 per hour.
        If m_lUpTimes.Count = 1 Then
            dDeltaHours = nUpTimeTicks / cm_dSnmpTicksPerHour
        Else
            dDeltaHours = (nUpTimeTicks - m_lUpTimes(0)) / cm_dSnmpTicksPerHour
            lBatchesCompleted -= m_lBatchesCompleted(0)
        End If

        ' Zero elapsed time, such as the same uptime twice, returns 0.
        If dDeltaHours > 0 Then
            fReturn = lBatchesCompleted / dDeltaHours
        End If

        ' Trimming after the calculation keeps at most five samples between calls, so the rate
        ' spans up to five intervals.
        If m_lUpTimes.Count > 5 Then
            m_lBatchesCompleted.RemoveAt(0)
            m_lUpTimes.RemoveAt(0)
        End If

        Return fReturn
    End Function

    Public Function IsSame(ByVal strName As String, ByVal strHost As String) As Boolean
        Dim blnReturn As Boolean

        ' Both name and host must match, using culture-sensitive CompareTo.
        blnReturn = MyBase.Text.CompareTo(strName) = 0 And _
                MyBase.SubItems(SubColumns.HostName).Text.CompareTo(strHost) = 0

        Return blnReturn
    End Function
#End Region

End Class
