' Reads monitoring data for a capture application from a remote agent over SNMP, covering uptime,
' batch counts, log entries, service names and service states. Open must run first: it resolves
' the host, creates the Snmp object and connects with the "public" community. Every query then
' joins a table OID from the constants below, a column number and a dotted row index, and reads it
' through that object. Application row indices have the form "PID.index", taken from the last two
' sub-ids of keys returned by GetServiceIndexMap. Octet-string values are decoded to text or local
' time by the private helpers.
Imports System.Text
Imports System.Net

Public Class GaltarixCaptureSnmp
    Implements IDisposable

#Region "Inner Classes"
    ''' <summary>
    ''' One row of the service table; ServiceIndex rebuilds the "PID.indexmap" row suffix used to
    ''' read other columns of the same row.
    ''' </summary>
    Public Class CaptureServiceInfo
        Public ServiceName As String
        Public ServiceIndexMap As UInt32
        Public CapturePID As UInt32
        Public ServiceState As String

        Public ReadOnly Property ServiceIndex() As String
            Get
                Return CapturePID & "." & ServiceIndexMap
            End Get
        End Property

    End Class
#End Region

#Region "Constants"
    Private Const cm_strSystemName As String = ".1.3.6.1.2.1.1.5.0"             'system name

    Private Const cm_strGaltarixCapture As String = ".1.3.6.1.4.1.21812.3.1.1.1.2"
    Private Const cm_strAppObjects As String = cm_strGaltarixCapture & ".3"
    ''' <summary>
    ''' Queries append a column and then a row index, e.g. cm_strAppEntry &amp; ".2." &amp; "1234.5"
    ''' reads column 2 of row 1234.5.
    ''' </summary>
    Private Const cm_strAppEntry As String = cm_strAppObjects & ".2.1"
    Private Const cm_strServiceEntry As String = cm_strAppObjects & ".5.1"
    Private Const cm_strAppLogEntry As String = cm_strAppObjects & ".3.1"

#End Region

#Region "Attributes"
    Private m_oSnmp As Snmp
    Private m_bDisposed As Boolean = False
#End Region

#Region "Methods"

    ''' <summary>
    ''' Uses the first address DNS returns; an unresolvable host throws before m_oSnmp is created.
    ''' </summary>
    Public Sub Open(ByVal strHost As String)
        Dim oHostEntry As IPHostEntry = Dns.GetHostEntry(strHost)

        m_oSnmp = New Snmp
        m_oSnmp.Open(oHostEntry.AddressList(0).ToString, "public")
    End Sub

    ''' <summary>
    ''' Needs a prior Open, since m_oSnmp is Nothing until then.
    ''' </summary>
    Public Sub Close()
        m_oSnmp.Close()
    End Sub

    ''' <summary>
    ''' Keys are full object IDs; pass one to GetAppIndexFromKey to get the row index the other
    ''' application queries expect.
    ''' </summary>
    Public Function GetServiceIndexMap() As Dictionary(Of String, Object)
        Return m_oSnmp.GetValueList(cm_strAppEntry & ".10") 'object name of index map
    End Function

    ''' <summary>
    ''' Keeps the last two sub-ids, so "...10.1234.5" becomes "1234.5".
    ''' </summary>
    Public Function GetAppIndexFromKey(ByVal strObjectID As String) As String
        Dim strReturn As String
        strReturn = GetNextToLastSubId(strObjectID) & "." & GetLastSubId(strObjectID)
        Return strReturn
    End Function

    Public Function GetUpTimeTicks(ByVal strAppIndex As String) As Integer
        Return CInt(m_oSnmp.GetValue(cm_strAppEntry & ".2." & strAppIndex)) 'object name of Uptime
    End Function

    Public Function GetBatchesCompleted(ByVal strAppIndex As String) As Integer
        Return CInt(m_oSnmp.GetValue(cm_strAppEntry & ".5." & strAppIndex)) 'object name of Batches Completed
    End Function

    Public Function GetLogEntries(ByVal strAppIndex As String) As SortedList(Of DateTime, String)
        Dim strReturn As New SortedList(Of DateTime, String)
        Dim oValueList As List(Of KeyValuePair(Of String, Object))
        Dim strAppIndices As List(Of String)
        Dim strNextAppIndices As List(Of String)
        Dim strLogIndex As String
        ' Only the last sub-id of the application index selects log rows, so "1234.5" reads the
        ' log rows under "5".
        strLogIndex = GetLastSubId(strAppIndex)

        strAppIndices = New List(Of String)
        strNextAppIndices = Nothing

        strAppIndices.Add(cm_strAppLogEntry & ".2." & strLogIndex)  'time stamp
        strAppIndices.Add(cm_strAppLogEntry & ".3." & strLogIndex)  'text message

        ' Walks the timestamp and message columns together with GET-NEXT until a call returns no
        ' values; a reply that does not hold exactly two values is skipped but does not end the
        ' loop.
        Do
            oValueList = m_oSnmp.GetNextValues(strAppIndices, strNextAppIndices)

            If oValueList.Count = 2 Then

                Dim dtStamp As DateTime = GetDateFromBytes(CType(oValueList(0).Value, Byte()))
                ' The row's last sub-id is added as 100-nanosecond ticks, so rows sharing a
                ' timestamp get distinct keys; an identical key would make Add throw.
                Dim tsSpan As New TimeSpan(GetLastSubId(oValueList(0).Key))
                dtStamp = dtStamp + tsSpan
                Dim strMessage As String = GetStringFromBytes(CType(oValueList(1).Value, Byte()))
                strReturn.Add(dtStamp, strMessage)
            End If

        Loop While oValueList.Count > 0

        Return strReturn
    End Function

    Public Function GetServiceList() As List(Of CaptureServiceInfo)
        Dim oReturn As New List(Of CaptureServiceInfo)
        Dim oNewItem As CaptureServiceInfo
        Dim oItem As KeyValuePair(Of String, Object)
        Dim strObjectTokens() As String

        ' Each key ends in ".PID.indexmap", and one extra GET per row fetches that service's
        ' state.
        For Each oItem In m_oSnmp.GetValueList(cm_strServiceEntry & ".2") 'object name of Service name
            oNewItem = New CaptureServiceInfo
            oNewItem.ServiceName = GetStringFromBytes(CType(oItem.Value, Byte()))
            strObjectTokens = oItem.Key.Split(New Char() {"."c})
            oNewItem.ServiceIndexMap = CUInt(strObjectTokens(strObjectTokens.Length - 1))
            oNewItem.CapturePID = CUInt(strObjectTokens(strObjectTokens.Length - 2))
            oNewItem.ServiceState = GetServiceState(oNewItem.ServiceIndex)
            oReturn.Add(oNewItem)
        Next

        Return oReturn
    End Function

    Public Function GetServiceName(ByVal strServiceIndex As String) As String
        Return GetStringValue(cm_strServiceEntry & ".2." & strServiceIndex)
    End Function

    Public Function GetServiceState(ByVal strServiceIndex As String) As String
        Return GetStringValue(cm_strServiceEntry & ".3." & strServiceIndex)
    End Function

    Public Function GetSystemName() As String
        Return GetStringValue(cm_strSystemName)
    End Function

    Private Function GetStringValue(ByVal strOid As String) As String
        Return GetStringFromBytes(CType(m_oSnmp.GetValue(strOid), Byte()))
    End Function

    ''' <summary>
    ''' Decodes as UTF-8 and trims NUL characters from both ends, removing zero padding.
    ''' </summary>
    Private Function GetStringFromBytes(ByVal oBytes() As Byte) As String
        Dim oEncoder As New UTF8Encoding
        Return oEncoder.GetString(oBytes).Trim(ControlChars.NullChar)
    End Function

    Private Function GetDateValue(ByVal strOid As String) As Date
        Return GetDateFromBytes(CType(m_oSnmp.GetValue(strOid), Byte()))
    End Function

    ''' <summary>
    ''' Bytes 0-1 are a big-endian year, then month, day, hour, minute, second and tenths of a
    ''' second (times 100 gives milliseconds); bytes 8-10, when present, are a sign character and
    ''' hours and minutes from UTC. With fewer than 11 bytes the offset stays zero and the time is
    ''' taken as UTC.
    ''' </summary>
    Private Function GetDateFromBytes(ByVal oBytes() As Byte) As Date
        Dim dtReturn As Date
        Dim nTmeSign As Integer
        Dim nYear As Integer
        Dim tsUtcOffset As TimeSpan

        If oBytes.Length >= 11 Then
            ' A "+" offset is subtracted to reach UTC: with '+', 2, 0 a local 12:00 becomes 10:00
            ' UTC, and ToLocalTime then converts it to this machine's zone.
            nTmeSign = CInt(IIf(oBytes(8) = Asc("+"), -1, 1))
            tsUtcOffset = New TimeSpan(nTmeSign * oBytes(9), nTmeSign * oBytes(10), 0)
        End If

        nYear = oBytes(0) * 256 + oBytes(1)
        dtReturn = New Date(nYear, oBytes(2), oBytes(3), oBytes(4), oBytes(5), oBytes(6), oBytes(7) * 100, DateTimeKind.Utc)

        Return (dtReturn + tsUtcOffset).ToLocalTime
    End Function

    Private Function GetLastSubId(ByVal strObjectID As String) As String
        Return GetLastSubId(strObjectID, 0)
    End Function

    Private Function GetNextToLastSubId(ByVal strObjectID As String) As String
        Return GetLastSubId(strObjectID, 1)
    End Function

    ''' <summary>
    ''' nCount counts back from the end, 0 giving the last dotted token and 1 the one before it.
    ''' </summary>
    Private Function GetLastSubId(ByVal strObjectID As String, ByVal nCount As Integer) As String
        Dim strTokens() As String
        strTokens = strObjectID.Split(New Char() {"."c})
        Return strTokens(strTokens.Length - 1 - nCount)
    End Function

#Region "IDisposable Support"

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Only the Dispose() path releases the Snmp object; calls after the first do nothing.
        If Not Me.m_bDisposed Then
            If disposing Then
                If Not (m_oSnmp Is Nothing) Then
                    m_oSnmp.Dispose()
                End If
            End If
        End If
        Me.m_bDisposed = True
    End Sub

#Region " IDisposable Support "
    'do not change this code
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

#End Region
End Class
