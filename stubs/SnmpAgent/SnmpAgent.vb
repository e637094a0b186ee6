Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>
''' Stands in for the SNMP service of a workstation with the suite's capture agent (068's extension
''' agent, which is lost), as 026's monitor asks it: an SNMPv1 agent on this machine that answers
''' GET and GETNEXT of any community from a values file, one object a line:
''' "&lt;object ID&gt; &lt;type&gt; &lt;value&gt;", the type string (text), octet (hex bytes), integer,
''' counter (Counter32) or timeticks; an object not in the file (or none after it) is noSuchName.
'''   SnmpAgent &lt;values file&gt;
''' It listens on UDP port 161, or the one in GALTARIX_SNMP_PORT (0: a free one), and prints the
''' port it took; Ctrl+C ends it.
''' </summary>
Module SnmpAgent

    Private ReadOnly m_oValues As New SortedList(Of String, Byte())(Comparer(Of String).Create(AddressOf CompareOids))

    Function Main(astrArgs() As String) As Integer
        If astrArgs.Length <> 1 Then
            Console.Error.WriteLine("SnmpAgent <values file>")
            Return 1
        End If
        Dim astrLines() As String = File.ReadAllLines(astrArgs(0))
        For i As Integer = 0 To astrLines.Length - 1
            Dim oLine As Match = Regex.Match(astrLines(i), "^\s*(\S+)\s+(\S+)\s?(.*)$")
            Try
                If oLine.Success Then
                    m_oValues(oLine.Groups(1).Value) = Value(oLine.Groups(2).Value, oLine.Groups(3).Value)
                ElseIf astrLines(i).Trim() <> "" Then
                    Throw New FormatException("no object ID, type and value")
                End If
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                Console.Error.WriteLine("{0}({1}): {2}", astrArgs(0), i + 1, ex.Message)
                Return 1
            End Try
        Next

        Dim strPort As String = Environment.GetEnvironmentVariable("GALTARIX_SNMP_PORT")
        Using oSocket As New UdpClient(New IPEndPoint(IPAddress.Any, If(String.IsNullOrEmpty(strPort), 161, Integer.Parse(strPort))))
            Console.WriteLine("SNMP agent on UDP port {0}", DirectCast(oSocket.Client.LocalEndPoint, IPEndPoint).Port)
            Do
                Dim oFrom As New IPEndPoint(IPAddress.Any, 0)
                Dim abAnswer() As Byte = Answer(oSocket.Receive(oFrom))
                oSocket.Send(abAnswer, abAnswer.Length, oFrom)
            Loop
        End Using
    End Function

    ''' <summary>The encoded value of a line of the values file.</summary>
    Private Function Value(strType As String, strValue As String) As Byte()
        Select Case strType.ToLowerInvariant()
            Case "string"
                Return Tlv(&H4, Text.Encoding.UTF8.GetBytes(strValue))
            Case "octet"
                strValue = strValue.Replace(" ", "")
                Return Tlv(&H4, Enumerable.Range(0, strValue.Length \ 2).Select(Function(i) Convert.ToByte(strValue.Substring(2 * i, 2), 16)).ToArray())
            Case "integer"
                Return Tlv(2, Number(Long.Parse(strValue)))
            Case "counter"
                Return Tlv(&H41, Number(Long.Parse(strValue)))
            Case "timeticks"
                Return Tlv(&H43, Number(Long.Parse(strValue)))
        End Select
        Throw New FormatException("unknown type " & strType)
    End Function

    Private Function CompareOids(a As String, b As String) As Integer
        Dim an() As Long = a.Trim("."c).Split("."c).Select(AddressOf Long.Parse).ToArray()
        Dim bn() As Long = b.Trim("."c).Split("."c).Select(AddressOf Long.Parse).ToArray()
        For i As Integer = 0 To Math.Min(an.Length, bn.Length) - 1
            If an(i) <> bn(i) Then Return an(i).CompareTo(bn(i))
        Next
        Return an.Length.CompareTo(bn.Length)
    End Function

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
        Dim nStatus As Integer = 0, nIndex As Integer = 0
        nAt = 0
        Dim nBinding As Integer = 0
        While nAt < abBindings.Length
            nBinding += 1
            Dim abBinding() As Byte = Read(abBindings, nAt, Nothing)
            Dim nIn As Integer = 0
            Dim abName() As Byte = Read(abBinding, nIn, Nothing)
            Dim strOid As String = DecodeOid(abName)
            Dim abValue() As Byte = Nothing
            ' Any PDU type but GetNextRequest is answered as a GET here, a SetRequest too, which a
            ' standard SNMPv1 agent would carry out as a set.
            If bType = &HA1 Then
                strOid = m_oValues.Keys.FirstOrDefault(Function(k) CompareOids(k, strOid) > 0)
            End If
            If strOid IsNot Nothing AndAlso m_oValues.ContainsKey(strOid) Then abValue = m_oValues(strOid)
            If abValue Is Nothing Then
                ' After a missing object the stub still fills in values for the other bindings,
                ' where a standard SNMPv1 agent answers an error with the bindings exactly as the
                ' request sent them.
                If nStatus = 0 Then nStatus = 2 : nIndex = nBinding
                oOut.AddRange(Tlv(&H30, Tlv(&H6, abName).Concat({CByte(5), CByte(0)}).ToArray()))
            Else
                oOut.AddRange(Tlv(&H30, Tlv(&H6, EncodeOid(strOid)).Concat(abValue).ToArray()))
            End If
        End While
        Dim abAnswerPdu() As Byte = Tlv(2, abId).Concat(Tlv(2, Number(nStatus))).Concat(Tlv(2, Number(nIndex))).Concat(Tlv(&H30, oOut.ToArray())).ToArray()
        ' The answer always has version 0 whatever the request's version was, where an agent that
        ' speaks only SNMPv1 drops a message of another version.
        Return Tlv(&H30, Tlv(2, {0}).Concat(Tlv(4, abCommunity)).Concat(Tlv(&HA2, abAnswerPdu)).ToArray())
    End Function

    Private Function Read(ab() As Byte, ByRef nAt As Integer, ByRef bTag As Byte) As Byte()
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

    Private Function Tlv(bTag As Byte, abContent() As Byte) As Byte()
        Dim oOut As New List(Of Byte) From {bTag}
        If abContent.Length < &H80 Then
            oOut.Add(CByte(abContent.Length))
        Else
            oOut.AddRange({CByte(&H82), CByte(abContent.Length \ 256), CByte(abContent.Length Mod 256)})
        End If
        oOut.AddRange(abContent)
        Return oOut.ToArray()
    End Function

    ''' <summary>The shortest two's-complement bytes: an INTEGER, or an unsigned Counter32 or TimeTicks.</summary>
    Private Function Number(nValue As Long) As Byte()
        Dim ab() As Byte = BitConverter.GetBytes(nValue).Reverse().ToArray()
        Dim nSkip As Integer = 0
        While nSkip < 7 AndAlso ((ab(nSkip) = 0 AndAlso ab(nSkip + 1) < &H80) OrElse (ab(nSkip) = &HFF AndAlso ab(nSkip + 1) >= &H80))
            nSkip += 1
        End While
        Return ab.Skip(nSkip).ToArray()
    End Function

    Private Function EncodeOid(strOid As String) As Byte()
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

    Private Function DecodeOid(ab() As Byte) As String
        Dim oIds As New List(Of Long) From {ab(0) \ 40, ab(0) Mod 40}
        Dim n As Long = 0
        For Each b As Byte In ab.Skip(1)
            n = n * 128 + (b And &H7F)
            If b < &H80 Then oIds.Add(n) : n = 0
        Next
        Return "." & String.Join(".", oIds)
    End Function
End Module
