Imports System.Runtime.InteropServices
Imports Galtarix.AbsDB

''
' Represents an interface that a validation plugin VBA setup application class should implement
'
<Guid("80035DBF-DB0A-45A6-B63F-4CD5CFBB998B"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IValPluginSetupController
   ''
   ' Data source

    Property Session() As AbsAdminSession
    ''
    ' Validation plugin association
    Property Association() As AbsValidationPlugInAssoc

    ''' <summary>
    ''' Drops the cached data objects and their plug-ins and clears Association, so Association must
    ''' be set again before the next SetupEvent.
    ''' </summary>
    Sub UnloadPlugins()
    ''
    'Setup event
    ' nEventType -- Type of event to fire
    Function SetupEvent(nEventType As DorvolinValPluginSetupEvent) As System.Collections.IEnumerator
End Interface
