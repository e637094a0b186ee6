' Wraps the Windows SNMP manager API (mgmtapi.dll and snmpapi.dll) to read values from one agent
' over a session opened by Open and released by Close or Dispose. Each public read builds a native
' variable-binding list from dotted OID strings, sends it through SnmpRequest, turns the reply
' into OID-string/value pairs with GetResults, and frees the list in a Finally block. GetValue
' does a single GET, GetValueList walks one subtree with repeated GETNEXT, and GetNextValues
' advances several table columns one step per call while the caller carries the progress in its
' two lists. Open must run before any read, since every request uses the stored session handle.
#Region "Imports"

Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
#End Region

Public Class Snmp
    Implements IDisposable

#Region "Declares"

    ''' <summary>
    ''' Header of a native binding array: list points to len contiguous SnmpVarBind entries, which
    ''' AllocBindList writes and GetResults reads at a stride of Marshal.SizeOf(SnmpVarBind).
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SnmpVarBindList
        Public list As IntPtr
        Public len As UInteger
    End Structure

    ''' <summary>
    ''' ids points to idLength unsigned sub-identifiers in native memory, so an OID from
    ''' SnmpMgrStrToOid must be released with SnmpUtilOidFree or by freeing the bind list that holds
    ''' it.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure AsnObjectIdentifier
        Public idLength As UInteger
        Public ids As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure AsnOctetString
        Public stream As IntPtr
        Public length As UInteger
        Public [dynamic] As Boolean
    End Structure

    ''' <summary>
    ''' Every member starts at offset 0, so they overlay one another and only the member matching
    ''' AsnAny.asnType holds a meaningful value; GetResults picks the member by that type.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)> _
    Public Structure AsnUnion
        <FieldOffset(0)> _
        Public number As Integer

        <FieldOffset(0)> _
        Public str As AsnOctetString

        <FieldOffset(0)> _
        Public [unsigned32] As UInteger

        <FieldOffset(0)> _
        Public obj As AsnObjectIdentifier
    End Structure

    ''' <summary>
    ''' Field order and sequential layout must match the native structure, because GetResults copies
    ''' entries straight out of native memory with PtrToStructure.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure AsnAny
        Public asnType As Byte
        Public asnValue As AsnUnion
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SnmpVarBind
        Public name As AsnObjectIdentifier
        Public value As AsnAny
    End Structure

    ' SNMP common datatypes 
    Public Enum SnmpSyntaxValues As Integer
        ASN_INTEGER = 2
        ASN_BITS = 3
        ASN_OCTETSTRING = 4
        ASN_NULL = 5
        ASN_OBJECTIDENTIFIER = 6
        ASN_IPADDRESS = 64
        ASN_COUNTER32 = 65
        ASN_GAUGE32 = 66
        ASN_TIMETICKS = 67
        ASN_OPAQUE = 68
        ASN_COUNTER64 = 70
        ASN_UINTEGER32 = 71
    End Enum

    'SNMP PDUs 
    Public Enum SnmpRequestType As Integer
        ''' <summary>
        ''' These tag values are passed to SnmpMgrRequest as a single byte.
        ''' </summary>
        PDU_GET = &HA0
        PDU_GETNEXT = &HA1
        PDU_SET = &HA3
    End Enum

    Public Enum SnmpErrorStatus As Integer
        NOERROR = 0
        TOOBIG = 1
        NOSUCHNAME = 2
        BADVALUE = 3
        READ_ONLY = 4
        GENERR = 5
        NOACCESS = 6
        WRONGTYPE = 7
        WRONGLENGTH = 8
        WRONGENCODING = 9
        WRONGVALUE = 10
        NOCREATION = 11
        INCONSISTENTVALUE = 12
        RESOURCEUNAVAILABLE = 13
        COMMITFAILED = 14
        UNDOFAILED = 15
        AUTHORIZATIONERROR = 16
        NOTWRITABLE = 17
        INCONSISTENTNAME = 18
    End Enum

    <DllImportAttribute("mgmtapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SnmpMgrOpen", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Function SnmpMgrOpen(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpAgentAddress As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpAgentCommunity As String, nTimeOut As Integer, nRetries As Integer) As IntPtr
    End Function

    <DllImportAttribute("mgmtapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SnmpMgrClose", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Function SnmpMgrClose(session As IntPtr) As Boolean
    End Function

    <DllImportAttribute("snmpapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SnmpUtilMemAlloc", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Function SnmpUtilMemAlloc(nBytes As UInteger) As IntPtr
    End Function

    <DllImportAttribute("snmpapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SnmpUtilMemFree", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Sub SnmpUtilMemFree(pMem As IntPtr)
    End Sub

    <DllImportAttribute("snmpapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SnmpUtilVarBindListFree", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Sub SnmpUtilVarBindListFree(ByRef pVbl As SnmpVarBindList)
    End Sub

    <DllImportAttribute("mgmtapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SnmpMgrStrToOid", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Function SnmpMgrStrToOid(<[In](), MarshalAs(UnmanagedType.LPStr)> str As String, <Out()> ByRef oid As AsnObjectIdentifier) As Boolean
    End Function

    <DllImportAttribute("snmpapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SnmpUtilOidFree", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Sub SnmpUtilOidFree(ByRef pOid As AsnObjectIdentifier)
    End Sub

    <DllImportAttribute("mgmtapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SnmpMgrOidToStr", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Function SnmpMgrOidToStr(<[In]()> ByRef oid As AsnObjectIdentifier, <Out()> ByRef str As IntPtr) As Boolean
    End Function

    <DllImportAttribute("snmpapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SnmpUtilOidNCmp", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Function SnmpUtilOidNCmp(ByRef pOid1 As AsnObjectIdentifier, ByRef pOid2 As AsnObjectIdentifier, nSubIds As UInteger) As Integer
    End Function

    <DllImportAttribute("mgmtapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SnmpMgrRequest", ExactSpelling:=True, SetLastError:=True)> _
    Public Shared Function SnmpMgrRequest(session As IntPtr, requestType As Byte, ByRef variableBindings As SnmpVarBindList, ByRef errorStatus As Integer, ByRef errorIndex As Integer) As Integer
    End Function
#End Region

#Region "Members"

    ''' <summary>
    ''' IntPtr.Zero means no open session; Close resets it so a second Close does nothing.
    ''' </summary>
    Dim m_hSession As IntPtr = IntPtr.Zero
    Dim m_bDisposed As Boolean = False

#End Region

#Region "Constructor/Destructor"

    Sub New()

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' The timeout is in milliseconds with no retries, so an unreachable agent makes each request
    ''' fail after about 10 seconds.
    ''' </summary>
    Public Sub Open(strAddress As String, strCommunity As String)
        Dim nRetries As Integer = 0
        Dim nTimeOut As Integer = 10000
        m_hSession = SnmpMgrOpen(strAddress, strCommunity, nTimeOut, nRetries)
        If m_hSession = IntPtr.Zero Then
            Throw New ApplicationException("SnmpMgrOpen fault occurred " + strAddress + " " + strCommunity)
        End If
    End Sub

    Public Sub Close()
        If m_hSession <> IntPtr.Zero Then
            SnmpMgrClose(m_hSession)
            m_hSession = IntPtr.Zero
        End If
    End Sub

    Public Function GetValue(strOid As String) As Object
        ' A GET needs a one-entry list whose value type is ASN_NULL, which AllocBindList sets up.
        Dim pVarBindList As SnmpVarBindList = AllocBindList(strOid)
        Try
            If SnmpRequest(SnmpRequestType.PDU_GET, pVarBindList) Then
                ' Only the first pair is used because the list holds one name; the agent's
                ' NOSUCHNAME status makes SnmpRequest return False, giving Nothing instead.
                Return GetResults(pVarBindList)(0).Value
            Else
                Return Nothing
            End If
        Finally
            FreeBindList(pVarBindList)
        End Try
    End Function

    ''' <summary>
    ''' Walks the subtree under strOid, keyed by the full OID of each returned name; the walk stops
    ''' when a reply falls outside strOid or the agent reports NOSUCHNAME.
    ''' </summary>
    Public Function GetValueList(strOid As String) As Dictionary(Of String, Object)
        Dim outList As New Dictionary(Of String, Object)
        Dim pVarBindList As SnmpVarBindList = AllocBindList(strOid)
        Try
            ' This copy of the root is only the comparison prefix; the bind list itself moves
            ' forward, since each GETNEXT reply replaces the name that the next request starts
            ' from.
            Dim oOid As AsnObjectIdentifier = GetObjectIdFromString(strOid)
            Try
                While SnmpGetNextRequest(pVarBindList, oOid)
                    Dim pair As KeyValuePair(Of String, Object) = GetResults(pVarBindList)(0)
                    outList.Add(pair.Key, pair.Value)
                End While
            Finally
                SnmpUtilOidFree(oOid)
            End Try
        Finally
            FreeBindList(pVarBindList)
        End Try
        Return outList
    End Function

    ''' <summary>
    ''' On the first call pass the table column roots in strObjectIds and Nothing in
    ''' strNextObjectIds; on each later call pass back both lists as this method left them. Example:
    ''' roots A and B with replies A.1 and B.1 give two pairs and next names A.1, B.1; if a later
    ''' reply to B.5 is outside B, B is removed from the roots and B.5 from the next names. An empty
    ''' result means every column is finished.
    ''' </summary>
    Public Function GetNextValues(ByRef strObjectIds As List(Of String), ByRef strNextObjectIds As List(Of String)) As List(Of KeyValuePair(Of String, Object))
        Dim outList As New List(Of KeyValuePair(Of String, Object))
        Dim pVarBindList As SnmpVarBindList
        If strNextObjectIds Is Nothing Then
            pVarBindList = AllocBindList(strObjectIds)
        Else
            pVarBindList = AllocBindList(strNextObjectIds)
        End If
        ' Only names still inside their root are added here, so finished columns drop out of the
        ' next batch, as their roots drop out of strObjectIds.
        strNextObjectIds = New List(Of String)

        Try
            If SnmpRequest(SnmpRequestType.PDU_GETNEXT, pVarBindList) Then
                ' The roots overload filters out rows that have left their column and removes
                ' those roots from strObjectIds as a side effect.
                For Each pair As KeyValuePair(Of String, Object) In GetResults(pVarBindList, strObjectIds)
                    outList.Add(pair)
                    strNextObjectIds.Add(pair.Key)
                Next
            End If
        Finally
            FreeBindList(pVarBindList)
        End Try
        Return outList
    End Function

#End Region

#Region "Helpers"

    Private Function AllocBindList(strObjectId As String) As SnmpVarBindList
        Dim oidList As New List(Of String)
        oidList.Add(strObjectId)
        Return AllocBindList(oidList)
    End Function

    ''' <summary>
    ''' The block is sized for all entries at once, so SnmpUtilVarBindListFree can later release it
    ''' together with each OID that SnmpMgrStrToOid allocated into it.
    ''' </summary>
    Private Function AllocBindList(strObjectIds As List(Of String)) As SnmpVarBindList
        Dim pVarBindList As New SnmpVarBindList()
        Dim pNewVarBind As IntPtr = SnmpUtilMemAlloc(CType(strObjectIds.Count * Marshal.SizeOf(GetType(SnmpVarBind)), UInteger))
        If pNewVarBind = IntPtr.Zero Then
            Throw New ApplicationException("Oid allocation fault occurred")
        End If
        pVarBindList.list = pNewVarBind
        pVarBindList.len = CType(strObjectIds.Count, UInteger)
        For Each strObjectId As String In strObjectIds
            Dim newVarBind As New SnmpVarBind()
            newVarBind.name = GetObjectIdFromString(strObjectId)
            ' Requests carry no value, so each entry is marked ASN_NULL.
            newVarBind.value.asnType = CByte(SnmpSyntaxValues.ASN_NULL)
            ' False is passed because the memory is freshly allocated and holds no old structure
            ' to release.
            Marshal.StructureToPtr(newVarBind, pNewVarBind, False)
            ' Advances to the next slot by one structure size, the same stride GetResults uses to
            ' read.
            pNewVarBind = New IntPtr(pNewVarBind.ToInt64() + Marshal.SizeOf(GetType(SnmpVarBind)))
        Next
        Return pVarBindList
    End Function

    ''' <summary>
    ''' Frees the names and any reply values the native side stored in the list, as well as the
    ''' array itself, so the list must not be read after this call.
    ''' </summary>
    Private Sub FreeBindList(variableBindings As SnmpVarBindList)
        SnmpUtilVarBindListFree(variableBindings)
    End Sub

    Private Function GetResults(variableBindings As SnmpVarBindList) As List(Of KeyValuePair(Of String, Object))
        Return GetResults(variableBindings, Nothing)
    End Function
    Private Function GetResults(variableBindings As SnmpVarBindList, strObjectIds As List(Of String)) As List(Of KeyValuePair(Of String, Object))
        Dim outList As New List(Of KeyValuePair(Of String, Object))
        Dim nRoot As Integer = 0
        ' len can be lower after a request than what AllocBindList set only if the native side
        ' changes it; the loop follows whatever length the reply holds.
        For i As Integer = 0 To variableBindings.len - 1
            Dim pNext As New IntPtr(variableBindings.list.ToInt64() + i * Marshal.SizeOf(GetType(SnmpVarBind)))
            Dim varBind As SnmpVarBind = CType(Marshal.PtrToStructure(pNext, GetType(SnmpVarBind)), SnmpVarBind)
            Dim oOid As AsnObjectIdentifier
            Dim bNewOid As Boolean
            bNewOid = True

            ' With root OIDs given, each reply is checked against its own root. Rows that have walked
            ' past their root are dropped, so the output can be shorter than the bind list, and so
            ' is their root: the roots stay in step with the names of the next batch.
            If (strObjectIds IsNot Nothing) Then
                oOid = GetObjectIdFromString(strObjectIds(nRoot))
                Try
                    ' SnmpUtilOidNCmp compares only the root's idLength leading sub-ids, so 0
                    ' means the reply name begins with the root, such as 1.3.6.1.2.1.1.5.0 under
                    ' 1.3.6.1.2.1.1.
                    bNewOid = 0 = SnmpUtilOidNCmp(varBind.name, oOid, oOid.idLength)
                Finally
                    SnmpUtilOidFree(oOid)
                End Try
                ' On a drop nRoot is not increased, because RemoveAt shifts the next root into the
                ' same index, keeping roots aligned with bind entries.
                If bNewOid Then nRoot += 1 Else strObjectIds.RemoveAt(nRoot)
            End If

            If bNewOid Then
                Dim type As Byte = varBind.value.asnType
                Dim strObjectId As String = GetStringFromObjID(varBind.name)
                Dim objValue As Object
                Select Case type
                    Case SnmpSyntaxValues.ASN_INTEGER
                        objValue = varBind.value.asnValue.number
                    Case SnmpSyntaxValues.ASN_OCTETSTRING, SnmpSyntaxValues.ASN_IPADDRESS
                        If (varBind.value.asnValue.str.length > 0) Then
                            Dim buffer(CInt(varBind.value.asnValue.str.length) - 1) As Byte
                            For j As Integer = 0 To varBind.value.asnValue.str.length - 1
                                buffer(j) = Marshal.ReadByte(varBind.value.asnValue.str.stream, j)
                            Next
                            objValue = buffer
                        Else
                            ' An empty string comes back as String.Empty rather than a zero-length
                            ' Byte array, so callers see two different types for this syntax.
                            objValue = String.Empty
                        End If
                    Case SnmpSyntaxValues.ASN_OBJECTIDENTIFIER
                        objValue = GetStringFromObjID(varBind.value.asnValue.obj)
                    Case SnmpSyntaxValues.ASN_GAUGE32, SnmpSyntaxValues.ASN_COUNTER32, SnmpSyntaxValues.ASN_TIMETICKS
                        ' These three syntaxes share the 32-bit unsigned member of the union and
                        ' are returned as UInteger.
                        objValue = varBind.value.asnValue.unsigned32
                    Case Else
                        ' Any syntax without a case here, such as Counter64 or Opaque, aborts the
                        ' whole result rather than skipping the row.
                        Throw New ApplicationException("Unimplemented ASN type: " & varBind.value.asnType)
                End Select
                outList.Add(New KeyValuePair(Of String, Object)(strObjectId, objValue))
            End If
        Next
        Return outList
    End Function

    ''' <summary>
    ''' The native call allocates the dotted string, so it is copied to a managed String before
    ''' SnmpUtilMemFree releases it.
    ''' </summary>
    Private Function GetStringFromObjID(ByRef oOid As AsnObjectIdentifier) As String
        Dim pStr As IntPtr
        SnmpMgrOidToStr(oOid, pStr)
        Dim strObjectID As String = Marshal.PtrToStringAnsi(pStr)
        SnmpUtilMemFree(pStr)
        Return strObjectID
    End Function

    ''' <summary>
    ''' The returned OID owns native memory, which the caller must free with SnmpUtilOidFree unless
    ''' it is handed to a bind list.
    ''' </summary>
    Private Function GetObjectIdFromString(strOID As String) As AsnObjectIdentifier
        Dim oOid As AsnObjectIdentifier
        If Not SnmpMgrStrToOid(strOID, oOid) Then
            Throw New ApplicationException("Oid fault occurred")
        End If
        Return oOid
    End Function


#End Region

#Region "Core"

    Private Function SnmpRequest(requestType As SnmpRequestType, ByRef variableBindings As SnmpVarBindList) As Boolean
        Dim errorStatus As Integer = 0
        Dim errorIndex As Integer = 0
        ' A zero return means the request itself failed, and the reason is read from the last
        ' Win32 error that the declaration preserves with SetLastError.
        If 0 = SnmpMgrRequest(m_hSession, CType(requestType, Byte), variableBindings, errorStatus, errorIndex) Then
            Dim win32Error As Integer = Marshal.GetLastWin32Error()
            Select Case win32Error
                Case 40
                    Throw New ApplicationException("The request timed-out.")
                Case 41
                    Throw New ApplicationException("Unexpected error file descriptors indicated by the Windows Sockets select function.")
                Case Else
                    Throw New ApplicationException(String.Format("Snmp Request Failed{0}Error: {1}", Environment.NewLine, win32Error))
            End Select
        End If
        ' Status 2 is NOSUCHNAME in the enum above; it is reported as False so GET can return
        ' Nothing and a GETNEXT walk can end at the last object, while every other nonzero status
        ' throws with the offending binding index.
        If errorStatus = 2 Then
            Return False
        ElseIf errorStatus > 0 Then
            Throw New ApplicationException(String.Format("Snmp Request Failed{0}ErrorStatus: {1}  ErrorIndex: {2}", Environment.NewLine, CType(errorStatus, SnmpErrorStatus).ToString(), errorIndex))
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Reads only the first binding, so it suits the single-name walk in GetValueList; True means
    ''' the reply name is still inside asnOid.
    ''' </summary>
    Private Function SnmpGetNextRequest(ByRef variableBindings As SnmpVarBindList, ByRef asnOid As AsnObjectIdentifier) As Boolean
        If SnmpRequest(SnmpRequestType.PDU_GETNEXT, variableBindings) Then
            Dim varBind As SnmpVarBind = CType(Marshal.PtrToStructure(variableBindings.list, GetType(SnmpVarBind)), SnmpVarBind)
            If 0 <> SnmpUtilOidNCmp(varBind.name, asnOid, asnOid.idLength) Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

#End Region

#Region "IDisposable Support"

    ''' <summary>
    ''' The flag keeps Close from running twice; unmanaged cleanup is done whether or not bDisposing
    ''' is set.
    ''' </summary>
    Protected Overridable Sub Dispose(bDisposing As Boolean)
        If Not m_bDisposed Then
            Close()
        End If
        m_bDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Cleanup has already run here, so the finalization queue need not call it again.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
