' Wraps one BatchField XML element and exposes only its Value attribute as a string.
Imports Galtarix.RENLETEC.Xml
Class clsBatchFieldElement
    Inherits clsXmlAIElement

    Public ReadOnly Property Value() As String
        Get
            Return Me.DataElement.GetStringAttribute("Value")
        End Get
    End Property
End Class
