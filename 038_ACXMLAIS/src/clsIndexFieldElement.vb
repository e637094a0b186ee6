' Wraps one IndexField XML element and exposes its Value attribute as a string.
Imports Galtarix.RENLETEC.Xml

Class clsIndexFieldElement
    Inherits clsXmlAIElement
    Public ReadOnly Property Value() As String
        Get
            Return DataElement.GetStringAttribute("Value")
        End Get
    End Property
End Class
