' Wraps one Page XML element and exposes two file names for it, ImportFileName and
' OriginalFileName, each read as a string attribute.
Imports Galtarix.RENLETEC.Xml
Class clsPageElement
    Inherits clsXmlAIElement

    Public ReadOnly Property ImportFileName() As String
        Get
            Return DataElement.GetStringAttribute("ImportFileName")
        End Get
    End Property

    Public ReadOnly Property OriginalFileName() As String
        Get
            Return DataElement.GetStringAttribute("OriginalFileName")
        End Get
    End Property
End Class
