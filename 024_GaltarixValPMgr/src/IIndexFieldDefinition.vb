Imports System.Runtime.InteropServices

''
' Represents an index field definition
'
' @remarks
' <p>It is intended for external classes to access properties of this class
' and not to call any methods</p>
'
<Guid("1A5FBEB0-B414-4136-A950-2C3DD8199269"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IIndexFieldDefinition

   ''
   ' Returns the index field name
   ReadOnly Property Name() As String

End Interface
