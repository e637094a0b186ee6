Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' An SNMPv1 agent on this machine for the monitor's tests, in place of a host's capture agent:
''' it answers GET and GETNEXT from its table of values on a free UDP port of the loopback
''' address, or every request with ErrorStatus when that is set.
''' </summary>
Public Class SnmpAgent
    Implements IDisposable

    Private ReadOnly m_oSocket As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
    Private ReadOnly m_oValues As New SortedList(Of String, Byte())(Comparer(Of String).Create(AddressOf CompareOids))
    Private ReadOnly m_oThread As Thread
    Public ErrorStatus As Integer

    Public Sub New()
        m_oThread = New Thread(AddressOf Serve) With {.IsBackground = True}
        m_oThread.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return DirectCast(m_oSocket.Client.LocalEndPoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub SetString(strOid As String, strValue As String)
        SetBytes(strOid, Text.Encoding.UTF8.GetBytes(strValue))
    End Sub

    Public Sub SetBytes(strOid As String, abValue As Byte())
        SyncLock m_oValues
            m_oValues(strOid) = Tlv(&H4, abValue)
        End SyncLock
    End Sub

    ''' <summary>An INTEGER (tag 2) or an unsigned value: Counter32 (&amp;H41), TimeTicks (&amp;H43).</summary>
    Public Sub SetNumber(strOid As String, nValue As Integer, Optional bTag As Byte = 2)
        SyncLock m_oValues
            m_oValues(strOid) = Tlv(bTag, Number(nValue))
        End SyncLock
    End Sub

    Private Shared Function CompareOids(a As String, b As String) As Integer
        Dim an() As Long = a.Trim("."c).Split("."c).Select(AddressOf Long.Parse).ToArray()
        Dim bn() As Long = b.Trim("."c).Split("."c).Select(AddressOf Long.Parse).ToArray()
        For i As Integer = 0 To Math.Min(an.Length, bn.Length) - 1
            If an(i) <> bn(i) Then Return an(i).CompareTo(bn(i))
        Next
        Return an.Length.CompareTo(bn.Length)
    End Function

    Private Sub Serve()
        Try
            Do
                Dim oFrom As New IPEndPoint(IPAddress.Any, 0)
                Dim abRequest() As Byte = m_oSocket.Receive(oFrom)
                Dim abAnswer() As Byte = Answer(abRequest)
                m_oSocket.Send(abAnswer, abAnswer.Length, oFrom)
            Loop
        Catch ex As ObjectDisposedException
        Catch ex As SocketException
        End Try
    End Sub

    ''' <summary>Message { version, community, PDU { id, status, index, bindings } }.</summary>
    Private Function Answer(abRequest() As Byte) As Byte()
        Dim nAt As Integer = 0
        Dim abMessage() As Byte = Read(abRequest, nAt, Nothing)
        nAt = 0
        Read(abMessage, nAt, Nothing)
        Dim abCommunity() As Byte = Read(abMessage, nAt, Nothing)
        Dim bType As Byte
        Dim abPdu() As Byte = Read(abMessage, nAt, bType)
        nAt = 0
        Dim abId() As Byte = Read(abPdu, nAt, Nothing)
        Read(abPdu, nAt, Nothing)
        Read(abPdu, nAt, Nothing)
        Dim abBindings() As Byte = Read(abPdu, nAt, Nothing)

        Dim oOut As New List(Of Byte)
        Dim nStatus As Integer = ErrorStatus, nIndex As Integer = If(ErrorStatus <> 0, 1, 0)
        nAt = 0
        Dim nBinding As Integer = 0
        While nAt < abBindings.Length
            nBinding += 1
            Dim abBinding() As Byte = Read(abBindings, nAt, Nothing)
            Dim nIn As Integer = 0
            Dim abName() As Byte = Read(abBinding, nIn, Nothing)
            Dim strOid As String = DecodeOid(abName)
            Dim abValue() As Byte = Nothing
            SyncLock m_oValues
                If bType = &HA1 Then
                    strOid = m_oValues.Keys.FirstOrDefault(Function(k) CompareOids(k, strOid) > 0)
                End If
                If strOid IsNot Nothing AndAlso m_oValues.ContainsKey(strOid) Then abValue = m_oValues(strOid)
            End SyncLock
            If abValue Is Nothing Then
                If nStatus = 0 Then nStatus = 2 : nIndex = nBinding
                oOut.AddRange(Tlv(&H30, Tlv(&H6, abName).Concat({CByte(5), CByte(0)}).ToArray()))
            Else
                oOut.AddRange(Tlv(&H30, Tlv(&H6, EncodeOid(strOid)).Concat(abValue).ToArray()))
            End If
        End While
        Dim abAnswerPdu() As Byte = Tlv(2, abId).Concat(Tlv(2, Number(nStatus))).Concat(Tlv(2, Number(nIndex))).Concat(Tlv(&H30, oOut.ToArray())).ToArray()
        Return Tlv(&H30, Tlv(2, {0}).Concat(Tlv(4, abCommunity)).Concat(Tlv(&HA2, abAnswerPdu)).ToArray())
    End Function

    Private Shared Function Read(ab() As Byte, ByRef nAt As Integer, ByRef bTag As Byte) As Byte()
        bTag = ab(nAt)
        Dim nLength As Integer = ab(nAt + 1)
        nAt += 2
        If nLength >= &H80 Then
            Dim nBytes As Integer = nLength And &H7F
            nLength = 0
            For i As Integer = 1 To nBytes
                nLength = nLength * 256 + ab(nAt)
                nAt += 1
            Next
        End If
        Dim abContent(nLength - 1) As Byte
        Array.Copy(ab, nAt, abContent, 0, nLength)
        nAt += nLength
        Return abContent
    End Function

    Private Shared Function Tlv(bTag As Byte, abContent() As Byte) As Byte()
        Dim oOut As New List(Of Byte) From {bTag}
        If abContent.Length < &H80 Then
            oOut.Add(CByte(abContent.Length))
        Else
            oOut.AddRange({CByte(&H82), CByte(abContent.Length \ 256), CByte(abContent.Length Mod 256)})
        End If
        oOut.AddRange(abContent)
        Return oOut.ToArray()
    End Function

    Private Shared Function Number(nValue As Integer) As Byte()
        Dim ab() As Byte = BitConverter.GetBytes(nValue).Reverse().ToArray()
        Dim nSkip As Integer = 0
        While nSkip < 3 AndAlso ((ab(nSkip) = 0 AndAlso ab(nSkip + 1) < &H80) OrElse (ab(nSkip) = &HFF AndAlso ab(nSkip + 1) >= &H80))
            nSkip += 1
        End While
        Return ab.Skip(nSkip).ToArray()
    End Function

    Private Shared Function EncodeOid(strOid As String) As Byte()
        Dim an() As Long = strOid.Trim("."c).Split("."c).Select(AddressOf Long.Parse).ToArray()
        Dim oOut As New List(Of Byte) From {CByte(an(0) * 40 + an(1))}
        For Each n As Long In an.Skip(2)
            Dim oSub As New List(Of Byte) From {CByte(n And &H7F)}
            n >>= 7
            While n > 0
                oSub.Insert(0, CByte(&H80 Or (n And &H7F)))
                n >>= 7
            End While
            oOut.AddRange(oSub)
        Next
        Return oOut.ToArray()
    End Function

    Private Shared Function DecodeOid(ab() As Byte) As String
        Dim oIds As New List(Of Long) From {ab(0) \ 40, ab(0) Mod 40}
        Dim n As Long = 0
        For Each b As Byte In ab.Skip(1)
            n = n * 128 + (b And &H7F)
            If b < &H80 Then oIds.Add(n) : n = 0
        Next
        Return "." & String.Join(".", oIds)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSocket.Close()
    End Sub
End Class
