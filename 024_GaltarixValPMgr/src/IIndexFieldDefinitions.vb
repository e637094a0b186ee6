Imports System.Runtime.InteropServices

''
' Represents a collection of index field definitions
'
' @remarks
' <p>It is intended for external classes to access individual members of
' the collection</p>
'
<Guid("652EB1AD-39E8-4AA2-9D2C-03478035B979"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IIndexFieldDefinitions

   ''
   ' Returns the number of items in the collection
   ReadOnly Property Count() As Integer
   ''
   ' An enumerator for use in For Each loops
   Function GetEnumerator() As System.Collections.IEnumerator
   ''
   ' The definition of that name (042 reads definitions through this default property)
   Default ReadOnly Property Item(vntIndexKey As Object) As IIndexFieldDefinition
End Interface
