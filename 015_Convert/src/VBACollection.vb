' Wraps one collection instance created at construction, so all items, keys and their order live
' in that inner object and this class keeps no state of its own.
Imports Galtarix.VBA.Interop

''' <summary>
''' Forwards every member to an inner CollectionClass, so this object can be passed wherever the
''' Galtarix Collection interface is expected.
''' </summary>
Public Class VBACollection
    Implements Galtarix.VBA.Interop.Collection
    ''' <summary>
    ''' Set only in the constructor and never reassigned, so every member of this wrapper reads and
    ''' changes the same inner collection.
    ''' </summary>
    Dim m_collection As Galtarix.VBA.Interop.Collection

    Public Sub New()
        m_collection = New CollectionClass
    End Sub

    Public Sub Add(ByRef Item As Object, Optional ByRef Key As Object = Nothing, Optional ByRef Before As Object = Nothing, Optional ByRef After As Object = Nothing) Implements Galtarix.VBA.Interop.Collection.Add
        m_collection.Add(Item, Key, Before, After)
    End Sub

    Public Function Count() As Integer Implements Galtarix.VBA.Interop.Collection.Count
        Return m_collection.Count()
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements Galtarix.VBA.Interop.Collection.GetEnumerator
        Return m_collection.GetEnumerator()
    End Function

    Public Function Item(ByRef Index As Object) As Object Implements Galtarix.VBA.Interop.Collection.Item
        Return m_collection.Item(Index)
    End Function

    Public Sub Remove(ByRef Index As Object) Implements Galtarix.VBA.Interop.Collection.Remove
        m_collection.Remove(Index)
    End Sub

    ''' <summary>
    ''' Non-generic enumeration returns the same enumerator as the public GetEnumerator, so both
    ''' ways of iterating walk one sequence.
    ''' </summary>
    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_collection.GetEnumerator()
    End Function

End Class
