Imports System.Runtime.InteropServices

''
' Enumeration that specifies a result of a runtime plugin event.

<ComVisible(True), Guid("BBD20F13-3F5D-4520-910C-9499C792725E")>
Public Enum DorvolinValPluginRuntimeResult
   ''
   ' Success
   DorvolinValPlugRuntimeResultSuccess = 0
   ''
   ' Errors Validation
   DorvolinValPlugRuntimeCallerValidationError = -2

   ' The names that plug-ins built against the other version of this library use (042).
   DorvolinValPluginRuntimeResultSuccess = DorvolinValPlugRuntimeResultSuccess
   DorvolinValPluginRuntimeResultErrorDefault = 1
   ' Return to editing: the caller's validation error.
   DorvolinValPluginRuntimeResultRetEdt = DorvolinValPlugRuntimeCallerValidationError
End Enum
