Imports System.Runtime.InteropServices

''
' Enumeration that specifies a runtime plugin event.
<Guid("D78EB336-C5BE-40EB-A4EB-56873C80E366"), ComVisible(True)>
Public Enum DorvolinValPluginRuntimeEvent
   ''
   ' Pre-load validation classes
   DorvolinValPlugRuntimeEventLoadValidation = 1
   ''
   ' Pre-process document event
   DorvolinValPlugRuntimeEventDocPreProcess = 2

   ''' <summary>
   ''' Each event is a distinct bit from 1 to 64, so events can be combined in RuntimeEventsCaught;
   ''' for example 4 Or 8 = 12 catches both field events.
   ''' </summary>
   DorvolinValPlugRuntimeEventPreField = 4
   DorvolinValPlugRuntimeEventPostField = 8
   ''
   ' Post process document event
   DorvolinValPlugRuntimeEventDocPostProcess = 16
   ''
   ' Un-load validation class
   DorvolinValPlugRuntimeEventUnloadValidation = 32

   DorvolinValPlugRuntimeEventUnloadBatch = 64

   ' The names that plug-ins built against the other version of this library use (042).
   DorvolinValPluginRuntimeEventLoadValidation = DorvolinValPlugRuntimeEventLoadValidation
   DorvolinValPluginRuntimeEventDocumentPreProcess = DorvolinValPlugRuntimeEventDocPreProcess
   DorvolinValPluginRuntimeEventFieldPreProcess = DorvolinValPlugRuntimeEventPreField
   DorvolinValPluginRuntimeEventFieldPostProcess = DorvolinValPlugRuntimeEventPostField
   DorvolinValPluginRuntimeEventDocumentPostProcess = DorvolinValPlugRuntimeEventDocPostProcess
   DorvolinValPluginRuntimeEventUnloadValidation = DorvolinValPlugRuntimeEventUnloadValidation
   DorvolinValPluginRuntimeEventHasSetupError = 128
   DorvolinValPluginRuntimeEventScriptFunction = 256

   ''
   ' Unknown event, to be used for testing
   DorvolinValPlugRuntimeEventUnknown = 268435456
   ''
   ' All runtime events as a bitfield
   DorvolinValPlugRuntimeEventAll = -1
End Enum
