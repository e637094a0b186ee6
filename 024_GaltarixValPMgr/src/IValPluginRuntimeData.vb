Imports System.Runtime.InteropServices

''
' Represents runtime data of a validation plugin
<Guid("BBA9765B-29A7-4343-9628-B3B5D2D67C3E"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IValPluginRuntimeData
    ''
    ' Name of the plugin
    ReadOnly Property Name() As String
    ''
    ' Plugin events to catch
    ReadOnly Property RuntimeEventsCaught() As Integer
    ''
    ' Plugin only
    ReadOnly Property ProcessOnlyIndexFieldName() As String
    ''
    ' Whether validation or a verification
    ReadOnly Property Caller() As DorvolinValPluginRuntimeCaller
    ''
    ' Name of the index field being validated
    ' Only allowed during PrepostField event
    ReadOnly Property IndexFieldName() As String
    ''
    ' Collection of index fields for a PostDocument event
    ReadOnly Property IndexFields() As IIndexFields
    ''
    ' Whether plugin UI supported
    ReadOnly Property SupportsUI() As Boolean
    ''
    ' Error message
    Property ErrorMessage() As String

    ''' <summary>
    ''' Same parameters as IValPluginData.LogError: three error codes, a message, the module name
    ''' and a line number, passed on to the log.
    ''' </summary>
    Sub LogError(Err1 As Integer, Err2 As Integer, Err3 As Integer, ErrorMessage As String, CodeModule As String, LineNumber As Integer)
End Interface
