' Builds a name-keyed dictionary of IndexFieldDefinition objects from a document definition's
' index fields and exposes it to COM as a read-only collection. InitDB must run before any lookup.
' Both indexers and both GetEnumerator methods read the same dictionary, and enumeration yields
' its values only.
Imports System.Runtime.InteropServices

<ProgId("ValPMgr.IndexFieldDefinitions"), _
Guid("76A73EA4-F63B-4691-9091-8943ADC27945"), _
ComVisible(True), _
ClassInterface(ClassInterfaceType.None)> _
Public Class IndexFieldDefinitions
    Implements IEnumerable
    Implements IIndexFieldDefinitions

    Private m_oCollection As New Dictionary(Of String, IndexFieldDefinition)

    Friend Sub InitDB(ByVal oAbsDocumentClass As Galtarix.AbsDB.AbsDocumentDef)

        ' Get all the index fields that are in the regular storage location
        Dim oIndexFieldsColl As Galtarix.AbsDB.AbsIndexFieldColl = oAbsDocumentClass.GetIndexFieldColl(2, Galtarix.AbsDB.AbsCollType.kAbsCollAll)
        ' Each database field is wrapped in ComDisposer, so its COM object is released as soon as
        ' its name has been copied, and the definition keeps only that string.
        Using oIndexFieldsEnum As New ComEnumerator(oIndexFieldsColl.GetEnumerator)
            Dim oAbsIndexField As Galtarix.AbsDB.AbsIndexField
            While oIndexFieldsEnum.MoveNext
                oAbsIndexField = oIndexFieldsEnum.Current
                Using oComDisposer As New ComDisposer(oAbsIndexField)
                    Dim oIndexField As New IndexFieldDefinition
                    oIndexField.InitDB(oAbsIndexField)
                    ' A repeated name makes Dictionary.Add throw ArgumentException, which ends
                    ' InitDB with the collection partly filled, though both Using blocks still
                    ' release their objects.
                    m_oCollection.Add(oIndexField.Name, oIndexField)
                End Using
            End While
        End Using
    End Sub

    Default Public ReadOnly Property Item(ByVal strIndexKey As String) As IndexFieldDefinition
        Get
            ' An unknown name throws KeyNotFoundException.
            Return m_oCollection.Item(strIndexKey)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As IIndexFieldDefinition Implements IIndexFieldDefinitions.Item
        Get
            Return m_oCollection.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer Implements IIndexFieldDefinitions.Count
        Get
            Return m_oCollection.Count
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_oCollection.Values.GetEnumerator
    End Function

    Private Function IIndexFieldDefinitions_GetEnumerator() As System.Collections.IEnumerator Implements IIndexFieldDefinitions.GetEnumerator
        Return m_oCollection.Values.GetEnumerator
    End Function

End Class
