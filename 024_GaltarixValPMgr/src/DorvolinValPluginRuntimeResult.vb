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
End Enum
