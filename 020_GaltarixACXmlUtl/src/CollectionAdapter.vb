Imports System.Runtime.InteropServices
Imports Galtarix.VBA.Interop

Public Class CollectionAdapter
	Implements Galtarix.VBA.Interop.Collection

	Dim collection As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection()

	Public Sub Add(ByRef Item As Object, Optional ByRef Key As Object = Nothing, Optional ByRef Before As Object = Nothing, Optional ByRef After As Object = Nothing) Implements Galtarix.VBA.Interop.Collection.Add
		Dim b, a As Object

		b = Before
		a = After

		If (TypeOf b Is System.Reflection.Missing) Then
			b = Nothing
		End If

		If (TypeOf a Is System.Reflection.Missing) Then
			a = Nothing
		End If

		collection.Add(Item, If(TypeOf Key Is System.Reflection.Missing, Nothing, CStr(Key)), b, a)
	End Sub

	Public Function Count() As Integer Implements Galtarix.VBA.Interop._Collection.Count
		Return collection.Count
	End Function

	Public Function GetEnumerator() As System.Collections.IEnumerator Implements Galtarix.VBA.Interop._Collection.GetEnumerator
		Return collection.GetEnumerator
	End Function

	Public Function Item(ByRef Index As Object) As Object Implements Galtarix.VBA.Interop._Collection.Item
		Return collection(Index)
	End Function

	Public Sub Remove(ByRef Index As Object) Implements Galtarix.VBA.Interop.Collection.Remove
		If TypeOf (Index) Is String Then
			collection.Remove(CStr(Index))
		ElseIf TypeOf (Index) Is Integer Then
			collection.Remove(CInt(Index))
		Else
			Throw New ArgumentException("Index must be String or Integer types", "Index")
		End If
	End Sub

	Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return collection.GetEnumerator
	End Function
End Class
