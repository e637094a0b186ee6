Imports System.Runtime.InteropServices

''
' Represents an index field
'
' @remarks
' <p>It is intended for external classes to access properties of this class
' and not to call any methods</p>
'
<Guid("296ADDEF-AF96-42C5-A702-FE897BF27411"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IIndexField
   ''
   ' Returns field name
   ReadOnly Property Name() As String
   ''
   ' Returns the field value
   Property Value() As String
   ''
   ' Returns the confidence
   Property Confidence() As Integer
End Interface
