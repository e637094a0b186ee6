' Read-only, COM-visible record of an index field's name, which InitDB copies once from the
' database field. Unlike IndexField it has no value, no confidence and no owner to notify.
Imports System.Runtime.InteropServices

<ProgId("ValPMgr.IndexFieldDefinition"), _
Guid("8F6FC583-2F50-4E0D-9908-7CEB7EB49AF0"), _
ClassInterface(ClassInterfaceType.None), _
ComVisible(True)> _
 Public Class IndexFieldDefinition
    Implements IIndexFieldDefinition

    Private m_strName As String

    Friend Sub InitDB(ByVal oAbsIndexField As Galtarix.AbsDB.AbsIndexField)
        m_strName = oAbsIndexField.Name
    End Sub

    Public ReadOnly Property Name() As String Implements IIndexFieldDefinition.Name
        Get
            Return m_strName
        End Get
    End Property
End Class
