' Wraps one Table XML element and gives access to its rows, each wrapped as a clsTableRowElement.
Imports Galtarix.RENLETEC.Xml
Class clsTableElement
    Inherits clsXmlAIElement

    ''' <summary>
    ''' Finds the TableRows container and wraps each TableRow child in a new object; a missing
    ''' container or no rows gives an empty list.
    ''' </summary>
    Public ReadOnly Property TableRows() As System.Collections.Generic.List(Of clsTableRowElement)
        Get
            Dim collTableRowElements As New System.Collections.Generic.List(Of clsTableRowElement)
            Dim oTableRowsElement As DataElement
            oTableRowsElement = DataElement.FindSingleChildElementByName("TableRows")
            If Not oTableRowsElement.IsNull Then
                Dim collDataElements As System.Collections.Generic.List(Of DataElement)
                collDataElements = oTableRowsElement.FindAllChildElementsByName("TableRow")
                If Not collDataElements Is Nothing Then
                    Dim oDataElement As DataElement
                    For Each oDataElement In collDataElements
                        Dim oTableRowElement As clsTableRowElement
                        oTableRowElement = New clsTableRowElement
                        oTableRowElement.DataElement = oDataElement
                        collTableRowElements.Add(oTableRowElement)
                    Next
                End If
            End If

            ' Assigning to the property name sets the Get's return value.
            TableRows = collTableRowElements
        End Get
    End Property

End Class
