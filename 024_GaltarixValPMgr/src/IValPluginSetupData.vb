Imports System.Runtime.InteropServices

''
' Represents setup data exposed to a setup plugin
<Guid("7B916520-6E25-40F3-917D-367FC97647A0"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IValPluginSetupData

    ''
    ' Name of the plugin
    Property Name() As String
    ''
    ' Events to catch from all that are available
    Property RuntimeEventsCaught() As Integer
    ''
    ' For plugin association only
    Property ProcessOnlyIndexFieldName() As String
    ''
    ' Definitions for all validation index fields in association
    ReadOnly Property IndexFieldDefinitions() As IIndexFieldDefinitions

    ''' <summary>
    ''' Writes the edited values back to the association in one transaction. This works only while
    ''' the plug-in is handling a setup event.
    ''' </summary>
    Sub Apply()
   ''
   ' Return message
   Sub ReturnMessage(strMessage As String)

    Sub LogError(Err1 As Integer, Err2 As Integer, Err3 As Integer, ErrorMessage As String, CodeModule As String, LineNumber As Integer)
End Interface
