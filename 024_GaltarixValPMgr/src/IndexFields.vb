' Loads every index field of a document definition into a name-keyed dictionary of IndexField
' objects and exposes them to COM, so plug-ins can read and write them. Each IndexField holds a
' reference back to this collection and sets Changed on every write. The document class clears
' Changed before each plug-in dispatch, so the flag reports only the writes made during the latest
' call.
Imports System.Runtime.InteropServices

<ProgId("ValPMgr.IndexFields"), _
Guid("A9686C12-1394-4298-AD48-D1039D99521B"), _
ClassInterface(ClassInterfaceType.None), _
ComVisible(True)> _
Public Class IndexFields
    Implements IEnumerable
    Implements IIndexFields

    Private m_oCollection As New Dictionary(Of String, IndexField)
    Private m_bChanged As Boolean

    Friend Sub InitDB(ByVal oAbsDocumentClass As Galtarix.AbsDB.AbsDocumentDef)

        ' Get all the index fields
        Dim oIndexFieldsColl As Galtarix.AbsDB.AbsIndexFieldColl
        oIndexFieldsColl = oAbsDocumentClass.GetIndexFieldColl(2, Galtarix.AbsDB.AbsCollType.kAbsCollAll)

        ' Step through all the items in the collection
        Dim oItemEnum As System.Collections.IEnumerator = Nothing

        Dim oAbsIndexField As Galtarix.AbsDB.AbsIndexField
        Dim oIndexField As IndexField
        Try
            ' The Finally block disposes the enumerator whether the loop finishes or throws, and
            ' each field read through it is copied by name only.
            oItemEnum = oIndexFieldsColl.GetEnumerator

            Do While oItemEnum.MoveNext()

                ' Get the next item
                oAbsIndexField = CType(oItemEnum.Current(), Galtarix.AbsDB.AbsIndexField)

                ' Create a copy of the item and store it there
                oIndexField = New IndexField
                oIndexField.InitDB(Me, oAbsIndexField)
                ' A repeated field name makes Add throw, which leaves the fields loaded so far in
                ' the dictionary.
                m_oCollection.Add(oIndexField.Name, oIndexField)

            Loop
        Finally
            ' Dispose the item enumerator
            If TypeOf (oItemEnum) Is IDisposable Then CType(oItemEnum, IDisposable).Dispose()
        End Try

    End Sub

    Public ReadOnly Property Item(ByVal strIndexKey As String) As IIndexField Implements IIndexFields.Item
        Get
            ' Throws KeyNotFoundException for a name the document class does not have.
            Return m_oCollection.Item(strIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer Implements IIndexFields.Count
        Get
            Return m_oCollection.Count
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_oCollection.Values.GetEnumerator
    End Function

    Private Function IIndexFields_GetEnumerator() As System.Collections.IEnumerator Implements IIndexFields.GetEnumerator
        Return m_oCollection.Values.GetEnumerator
    End Function

    Public Property Changed() As Boolean Implements IIndexFields.Changed
        Get
            Return m_bChanged
        End Get
        Set(ByVal value As Boolean)
            m_bChanged = value
        End Set
    End Property

End Class
