Imports System.Runtime.InteropServices

''
' Enumeration that specifies the caller of a runtime event.
<Guid("3E2209BA-B2DF-4983-B918-B2DAE665246C"), ComVisible(True)>
Public Enum DorvolinValPluginRuntimeCaller
    ''
    ' Caller unknown This is a bitfield with the two pieces that can
    ' be unknown added together.
    '
    ' @ENUMITEM DorvolinValPlugRuntimeCallerValidation
    ' @ENUMITEM DorvolinValPlugRuntimeCallerVerification
    ' @ENUMITEM DorvolinValPlugRuntimeCallerCustomModule
    '
    ' @ENUMITEM DorvolinValPlugRuntimeCallerUnknown
    ' @ENUMITEM DorvolinValPlugRuntimeCallerUnknownSequential
    ' @ENUMITEM DorvolinValPlugRuntimeCallerUnknownRandom
    '

   DorvolinValPlugRuntimeCallerValidation = 10
   DorvolinValPlugRuntimeCallerVerification = 20
   DorvolinValPlugRuntimeCallerCustomModule = 30

   ''' <summary>
   ''' Unknown callers start at 1000. The sequential and random variants add 10 and 20, the same
   ''' offsets the known callers use.
   ''' </summary>
   DorvolinValPlugRuntimeCallerUnknown = 1000
   DorvolinValPlugRuntimeCallerUnknownSequential = 1010
   DorvolinValPlugRuntimeCallerUnknownRandom = 1020

   ' The name that plug-ins built against the other version of this library use (042).
   DorvolinValPluginRuntimeCallerVerify = DorvolinValPlugRuntimeCallerVerification
End Enum
