' Wraps one TableRow XML element and exposes its index fields, using the same clsIndexFieldElement
' type as document and folder fields.
Imports Galtarix.RENLETEC.Xml
Class clsTableRowElement
    Inherits clsXmlAIElement
    ''' <summary>
    ''' Reads IndexFields/IndexField under this row only. Each call returns a new list of new
    ''' wrappers, empty when the container is missing.
    ''' </summary>
    Public ReadOnly Property IndexFields() As System.Collections.Generic.List(Of clsIndexFieldElement)
        Get
            Dim collIndexFieldElements As New System.Collections.Generic.List(Of clsIndexFieldElement)
            Dim oIndexFieldsElement As DataElement
            oIndexFieldsElement = DataElement.FindSingleChildElementByName("IndexFields")
            If Not oIndexFieldsElement.IsNull Then
                Dim collDataElements As System.Collections.Generic.List(Of DataElement)
                collDataElements = oIndexFieldsElement.FindAllChildElementsByName("IndexField")
                If Not collDataElements Is Nothing Then
                    Dim oDataElement As DataElement
                    For Each oDataElement In collDataElements
                        Dim oIndexFieldElement As clsIndexFieldElement
                        oIndexFieldElement = New clsIndexFieldElement
                        oIndexFieldElement.DataElement = oDataElement
                        collIndexFieldElements.Add(oIndexFieldElement)
                    Next oDataElement
                End If
            End If

            ' Assigning to the property name sets the value the Get returns.
            IndexFields = collIndexFieldElements
        End Get
    End Property
End Class
