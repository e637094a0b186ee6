' Holds one index field's name, value and confidence for a document class and exposes them to COM
' through IIndexField. InitDB copies only the name from the database field, with the value
' starting empty and the confidence at zero. Every assignment through either setter, even of an
' equal value, flags the owning IndexFields as changed, which is how the controller's
' IndexesChanged learns that a field was written.
Imports System.Runtime.InteropServices

<ProgId("ValPMgr.IndexField"), _
Guid("19A87D95-4675-4F41-9EAC-D4FEE1857EB6"), _
ClassInterface(ClassInterfaceType.None), _
ComVisible(True)> _
Public Class IndexField
    Implements IIndexField

    Private m_strName As String
    Private m_strValue As String
    Private m_lConfidence As Integer
    Private m_oIndexFields As IndexFields

    Friend Sub InitDB( _
    ByVal oIndexFields As IndexFields, _
    ByVal oAbsIndexField As Galtarix.AbsDB.AbsIndexField)

        m_oIndexFields = oIndexFields
        m_strName = oAbsIndexField.Name()
        m_strValue = String.Empty
        m_lConfidence = 0

    End Sub

    Public ReadOnly Property Name() As String Implements IIndexField.Name
        Get
            Return m_strName
        End Get
    End Property

    Public Property Value() As String Implements IIndexField.Value
        Get
            Return m_strValue
        End Get
        Set(ByVal Value As String)
            m_strValue = Value
            m_oIndexFields.Changed = True
        End Set
    End Property

    Public Property Confidence() As Integer Implements IIndexField.Confidence
        Get
            Return m_lConfidence
        End Get
        Set(ByVal Value As Integer)
            m_lConfidence = Value
            m_oIndexFields.Changed = True
        End Set
    End Property
End Class
