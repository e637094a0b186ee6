' Base wrapper for every element class here. It holds the DataElement it reads, exposes the Name,
' ErrorCode and ErrorMessage attributes, and has methods to set or clear the error pair.
Imports Galtarix.RENLETEC.Xml
Class clsXmlAIElement
    ''' <summary>
    ''' Starts bound to a new DataElement until a caller assigns another through the DataElement
    ''' property, as the collection properties do.
    ''' </summary>
    Private m_oDataElement As New DataElement

    Public Property DataElement() As DataElement
        Get
            Return m_oDataElement
        End Get
        Set(ByVal Value As DataElement)
            m_oDataElement = Value
        End Set
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return m_oDataElement.GetStringAttribute("Name")
        End Get

    End Property
    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return CInt(m_oDataElement.GetLongAttribute("ErrorCode"))
        End Get
    End Property
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return m_oDataElement.GetStringAttribute("ErrorMessage")
        End Get
    End Property
    Public Sub ResetErrorInfo()
        m_oDataElement.DeleteAttribute("ErrorCode")
        m_oDataElement.DeleteAttribute("ErrorMessage")
    End Sub
    ''' <summary>
    ''' Writes nothing when the bound element is null; ResetErrorInfo has no such check.
    ''' </summary>
    Public Sub SetErrorInfo(ByVal lErrorCode As Integer, ByVal strErrorMessage As String)
        If (Not m_oDataElement.IsNull()) Then
            m_oDataElement.SetLongAttribute("ErrorCode", CLng(lErrorCode))
            m_oDataElement.SetStringAttribute("ErrorMessage", strErrorMessage)
        End If
    End Sub
End Class
