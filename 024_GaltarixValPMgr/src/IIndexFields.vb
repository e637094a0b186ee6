Imports System.Runtime.InteropServices

''
' Represents a collection of index fields
'
' @remarks
' <p>It is intended for external classes to access individual members of
' the collection</p>
'
<Guid("CAC54F70-F2E9-480A-AEF9-5DBDE2BFEB2A"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IIndexFields

   ''
   ' Returns the number of items in the collection
   ReadOnly Property Count() As Integer
   ''
   ' An enumerator for use in For Each loops
   Function GetEnumerator() As System.Collections.IEnumerator
   ''
   ' Whether any of the fields has changed
   Property Changed() As Boolean
   ''
   ' The field of that name (042 reads fields through this default property)
   Default ReadOnly Property Item(strIndexKey As String) As IIndexField

End Interface
