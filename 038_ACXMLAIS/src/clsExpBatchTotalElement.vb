' Wraps one ExpectedBatchTotal element and its Value attribute.
Imports Galtarix.RENLETEC.Xml
Class clsExpBatchTotalElement
    Inherits clsXmlAIElement

    Public ReadOnly Property Value() As String
        Get
            Return DataElement.GetStringAttribute("Value")
        End Get
    End Property
    Public ReadOnly Property ValueSpecified() As Boolean
        Get
            ' A Value of "0" counts as unspecified. And evaluates both sides, so the value is read
            ' even when the attribute is missing.
            Return DataElement.AttributeExists("Value") And DataElement.GetStringAttribute("Value") <> "0"
        End Get
    End Property
End Class
