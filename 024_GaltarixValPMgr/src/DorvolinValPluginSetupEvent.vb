Imports System.Runtime.InteropServices

''
' Enumeration that specifies a setup event.
<Guid("BC872993-76AC-4D0C-9830-DEF686064926"), ComVisible(True)>
Public Enum DorvolinValPluginSetupEvent
   ''
   ' Properties event
   DorvolinValPlugSetupEventProperties = 1
   ''
   ' Publish warnings that don't preventing plugin from being saved
   DorvolinValPlugSetupEventPublishWarnings = 2
   ''
   ' Publish errors that preventing plugin from being saved
   DorvolinValPlugSetupEventPublishErrors = 4
   ''
   ' Can be fired to test a plugin
   DorvolinValPlugRuntimeEventUnknown = 268435456

   ' The names that plug-ins built against the other version of this library use (042).
   DorvolinValPluginSetupEventProperties = DorvolinValPlugSetupEventProperties
   DorvolinValPluginSetupEventPublish = DorvolinValPlugSetupEventPublishWarnings
   DorvolinValPluginSetupEventValidate = DorvolinValPlugSetupEventPublishErrors
End Enum
