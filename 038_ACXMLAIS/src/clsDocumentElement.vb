' Wraps one Document XML element: its form type name, its pages, its index fields and its tables.
' Each collection property finds a named container child, wraps each matching grandchild in a new
' typed element object, and returns a new list. That list is empty when the container or its
' children are absent.
Imports System.Collections.Generic
Imports Galtarix.RENLETEC.Xml

Class clsDocumentElement
    Inherits clsXmlAIElement
    ''' <summary>
    ''' Tells whether FormTypeName is present at all, so callers need not infer absence from the
    ''' value FormTypeName returns.
    ''' </summary>
    Public ReadOnly Property FormTypeSpecified() As Boolean
        Get
            Return DataElement.AttributeExists("FormTypeName")
        End Get
    End Property

    Public ReadOnly Property FormTypeName() As String
        Get
            Return DataElement.GetStringAttribute("FormTypeName")
        End Get
    End Property

    ''' <summary>
    ''' Returns the pages of this document only, taken from its Pages/Page children.
    ''' </summary>
    Public ReadOnly Property Pages() As System.Collections.Generic.List(Of clsPageElement)
        Get
            Dim collPageElements As New System.Collections.Generic.List(Of clsPageElement)
            Dim oPagesElement As DataElement
            oPagesElement = DataElement.FindSingleChildElementByName("Pages")
            If Not oPagesElement.IsNull() Then
                Dim collDataElements As System.Collections.Generic.List(Of DataElement)
                collDataElements = oPagesElement.FindAllChildElementsByName("Page")
                ' The child lookup can return Nothing; in that case the loop is skipped and the
                ' empty list stands.
                If Not collDataElements Is Nothing Then
                    Dim oDataElement As DataElement

                    For Each oDataElement In collDataElements
                        Dim oPageElement As clsPageElement
                        oPageElement = New clsPageElement
                        oPageElement.DataElement = oDataElement
                        collPageElements.Add(oPageElement)
                    Next
                End If
            End If

            ' Assigning to the property name sets the value the Get returns.
            Pages = collPageElements
        End Get
    End Property

    ''' <summary>
    ''' Returns document-level index fields from IndexFields/IndexField; fields inside table rows
    ''' come through Tables instead.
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
                        ' Each read creates fresh wrappers, so cache the list when iterating it
                        ' more than once rather than reading the property again.
                        oIndexFieldElement = New clsIndexFieldElement
                        oIndexFieldElement.DataElement = oDataElement
                        collIndexFieldElements.Add(oIndexFieldElement)
                    Next
                End If
            End If

            Return collIndexFieldElements
        End Get
    End Property

    ''' <summary>
    ''' Returns tables from the Tables/Table children; each clsTableElement leads on to its rows and
    ''' their index fields.
    ''' </summary>
    Public ReadOnly Property Tables() As System.Collections.Generic.List(Of clsTableElement)
        Get
            Dim collTableElements As New System.Collections.Generic.List(Of clsTableElement)
            Dim oTablesElement As DataElement
            oTablesElement = DataElement.FindSingleChildElementByName("Tables")
            If Not oTablesElement.IsNull() Then
                Dim collDataElements As System.Collections.Generic.List(Of DataElement)
                collDataElements = oTablesElement.FindAllChildElementsByName("Table")
                If Not collDataElements Is Nothing Then
                    Dim oDataElement As DataElement
                    For Each oDataElement In collDataElements
                        Dim oTableElement As clsTableElement
                        oTableElement = New clsTableElement
                        oTableElement.DataElement = oDataElement
                        collTableElements.Add(oTableElement)
                    Next
                End If
            End If

            ' This is the same implicit return as in Pages.
            Tables = collTableElements
        End Get
    End Property
End Class
