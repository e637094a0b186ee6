Imports System.Runtime.InteropServices
Imports Galtarix.AbsDB

''
' Summary of IValPluginRuntimeController.
<ComVisible(True)>
<Guid("810FA84F-4450-4ED6-BC28-61C792E8992F")>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IValPluginRuntimeController

    ''
    ' Description of Session
    Property Session() As Galtarix.AbsDB.AbsOpsSession

    Property DocumentClass() As String

    ''' <summary>
    ''' Indexed property that reads or sets the confidence of the field with the given name.
    ''' </summary>
    Property IndexFieldConfidence(strIndexFieldName As String) As Integer

    Property IndexField() As String

    ''' <summary>
    ''' Tells plug-ins whether validation, verification or a custom module raised the event.
    ''' </summary>
    Property Caller() As DorvolinValPluginRuntimeCaller

    ' Checks if indexes changed and that at least one of
    ' the changed indexes belongs to the validation associations
    ReadOnly Property IndexesChanged As Boolean
    ''
    ' Whether plugin UI supported
    Property SupportsUI As Boolean

    ' Whether there are any plugins to run for the document
    ' NOTE: VM has to check it and avoid calling runtime events if without plugins
    ReadOnly Property HasPlugins() As Boolean

    ' Plugin error message
    Property ErrorMessage() As String

    Sub PrepareDocumentClass(oAbsDocumentClass As AbsDocumentDef)
    Function RuntimeEvent(nEventType As DorvolinValPluginRuntimeEvent) As DorvolinValPluginRuntimeResult
    ''' <summary>
    ''' Event values are single bits, so each event can be checked on its own before RuntimeEvent is
    ''' called.
    ''' </summary>
    Function CatchesRuntimeEvent(nEventType As DorvolinValPluginRuntimeEvent) As Boolean
    Function RuntimeScriptEvent(strName As String, strParam As String) As String
End Interface
