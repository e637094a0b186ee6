Imports System.Runtime.InteropServices

''
' Represents an interface that a validation plugin setup class should implement
<Guid("3EE1CF5C-C519-483B-8E5F-C9CDDAD79D86"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IValPluginSetup

   ''
   ' Notification of a controller event
   Sub SetupEvent(nEventType As DorvolinValPluginSetupEvent, oSetupData As ValPluginSetupData)
End Interface
