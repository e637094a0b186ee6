''' <summary>
''' Wraps a Microsoft.VisualBasic.Collection behind the Galtarix.VBA.Interop.Collection interface
''' and forwards each member to that private instance. Optional arguments passed as
''' System.Reflection.Missing become Nothing before forwarding. Enumeration through either interface
''' walks the same inner collection.
''' </summary>
Public Class CollectionAdapter
	Implements Galtarix.VBA.Interop.Collection


    Private collection As New Microsoft.VisualBasic.Collection

    Sub New()
    End Sub

    ''' <summary>
    ''' Each string is added with itself as its key, so a duplicate string in the list makes the
    ''' inner collection's Add throw.
    ''' </summary>
    Sub New(ByVal collection As List(Of String))

        For Each item As Object In collection
            Me.Add(item, item)
        Next

    End Sub

    Sub Add(ByRef Item As Object, Optional ByRef Key As Object = Nothing, Optional ByRef Before As Object = Nothing, Optional ByRef After As Object = Nothing) Implements Galtarix.VBA.Interop.Collection.Add

        Dim vBefore As Object = Before
        Dim vAfter As Object = After

        ' Missing is replaced with Nothing so that the inner Add treats the position as not given.
        If TypeOf vBefore Is System.Reflection.Missing Then vBefore = Nothing
        If TypeOf vAfter Is System.Reflection.Missing Then vAfter = Nothing

        collection.Add(Item, If(TypeOf Key Is System.Reflection.Missing, Nothing, CStr(Key)), vBefore, vAfter)

    End Sub

    Function Count() As Integer Implements Galtarix.VBA.Interop.Collection.Count

        Return collection.Count

    End Function

    Function GetEnumerator() As IEnumerator Implements Galtarix.VBA.Interop.Collection.GetEnumerator

        Return collection.GetEnumerator

    End Function

    Function Item(ByRef Index As Object) As Object Implements Galtarix.VBA.Interop.Collection.Item

        Return collection.Item(Index)

    End Function

    Sub Remove(ByRef Index As Object) Implements Galtarix.VBA.Interop.Collection.Remove

        ' Only String keys and Integer positions are accepted, so other numeric types such as Long
        ' or Short reach the exception.
        If TypeOf Index Is String Then
            collection.Remove(CType(Index, String))
        ElseIf TypeOf Index Is Integer Then
            collection.Remove(CType(Index, Integer))
        Else
            Throw New ArgumentException("Index must be String or Integer types", "Index")
        End If

    End Sub

    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return collection.GetEnumerator
    End Function

End Class
