' Runtime plugins implement this interface: each call passes in the shared runtime data and
' returns either a result code or a string.
Imports System.Runtime.InteropServices

''
' Summary of IValPluginRuntime.
<ComVisible(True)>
<Guid("C22996C6-6C25-4E48-836E-0FDB33C127BA")>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IValPluginRuntime
   ''
   ' Description of RuntimeEvent
   Function RuntimeEvent(nEventType As DorvolinValPluginRuntimeEvent, oRuntimeData As ValPluginRuntimeData) As DorvolinValPluginRuntimeResult
    ''' <summary>
    ''' Takes a free-form string parameter and returns a string.
    ''' </summary>
    Function RuntimeScriptEvent(oRuntimeData As ValPluginRuntimeData, strParam As String) As String

End Interface
