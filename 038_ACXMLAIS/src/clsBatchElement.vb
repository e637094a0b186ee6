' Wraps one Batch XML element and exposes its attributes and child collections as typed
' properties. Most collection properties look up a container child (BatchFields,
' ExpectedBatchTotals, Folders, Documents or Pages), wrap each matching child element in a new
' element object bound to the found DataElement, and return a fresh list. Repeated reads therefore
' walk the XML again and yield new wrapper objects. In those properties a missing container or no
' matches gives an empty list. DocumentPages instead flattens the pages of documents found
' directly under the batch and inside folders.
Imports Galtarix.RENLETEC.Xml

Class clsBatchElement
    Inherits clsXmlAIElement

    Public ReadOnly Property BatchClassName() As String
        Get
            Return DataElement.GetStringAttribute("BatchClassName")
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Return DataElement.GetStringAttribute("Description")
        End Get
    End Property
    ''' <summary>
    ''' CInt narrows the long attribute value, so a stored value outside the Integer range raises
    ''' OverflowException. Check PrioritySpecified to tell an absent attribute from a real value.
    ''' </summary>
    Public ReadOnly Property Priority() As Integer
        Get
            Return CInt(DataElement.GetLongAttribute("Priority"))
        End Get
    End Property
    Public ReadOnly Property PrioritySpecified() As Boolean
        Get
            Return DataElement.AttributeExists("Priority")
        End Get
    End Property
    Public ReadOnly Property EnableAutomaticSeparationAndFormID() As Boolean
        Get
            Return DataElement.GetBooleanAttribute("EnableAutomaticSeparationAndFormID")
        End Get
    End Property
    ''' <summary>
    ''' This is the only writable property here; the setter writes the Processed attribute on the
    ''' wrapped element instead of keeping it in a field.
    ''' </summary>
    Public Property Processed() As Boolean
        Get
            Return DataElement.GetBooleanAttribute("Processed")
        End Get
        Set(ByVal Value As Boolean)
            DataElement.SetBooleanAttribute("Processed", Value)
        End Set
    End Property
    Public ReadOnly Property RelativeImageFilePath() As String
        Get
            Return DataElement.GetStringAttribute("RelativeImageFilePath")
        End Get
    End Property

    ''' <summary>
    ''' Pairs with RelativeImageFilePath so callers can tell an absent attribute apart from whatever
    ''' the getter returns for it.
    ''' </summary>
    Public ReadOnly Property RelativeImageFilePathSpecified() As Boolean
        Get
            Return DataElement.AttributeExists("RelativeImageFilePath")
        End Get
    End Property
    ''' <summary>
    ''' Returns one clsBatchFieldElement for each BatchField child of the BatchFields container, in
    ''' the order the lookup returns them.
    ''' </summary>
    Public ReadOnly Property BatchFields() As System.Collections.Generic.List(Of clsBatchFieldElement)
        Get
            Dim collBatchFieldElements As New System.Collections.Generic.List(Of clsBatchFieldElement)
            Dim oBatchFieldsElement As DataElement
            oBatchFieldsElement = DataElement.FindSingleChildElementByName("BatchFields")
            ' The lookup result is tested with IsNull rather than compared with Nothing; when
            ' IsNull reports no container, the empty list is returned.
            If Not oBatchFieldsElement.IsNull() Then
                Dim collDataElements As System.Collections.Generic.List(Of DataElement)
                collDataElements = oBatchFieldsElement.FindAllChildElementsByName("BatchField")
                ' FindAllChildElementsByName may hand back Nothing; this guard keeps the For Each
                ' from throwing.
                If Not collDataElements Is Nothing Then
                    Dim oDataElement As DataElement
                    For Each oDataElement In collDataElements
                        Dim oBatchFieldElement As clsBatchFieldElement
                        ' A new wrapper is created for each element, so identity comparisons
                        ' between lists from separate reads fail even for the same XML node.
                        oBatchFieldElement = New clsBatchFieldElement
                        oBatchFieldElement.DataElement = oDataElement
                        collBatchFieldElements.Add(oBatchFieldElement)
                    Next
                End If
            End If

            Return collBatchFieldElements
        End Get
    End Property
    ''' <summary>
    ''' Uses the same container-then-children walk as BatchFields, over
    ''' ExpectedBatchTotals/ExpectedBatchTotal.
    ''' </summary>
    Public ReadOnly Property ExpectedBatchTotals() As System.Collections.Generic.List(Of clsExpBatchTotalElement)
        Get
            Dim collExpBatchTotalElements As New System.Collections.Generic.List(Of clsExpBatchTotalElement)
            Dim oExpectedBatchTotalsElement As DataElement
            oExpectedBatchTotalsElement = DataElement.FindSingleChildElementByName("ExpectedBatchTotals")
            If Not oExpectedBatchTotalsElement.IsNull() Then
                Dim collDataElements As System.Collections.Generic.List(Of DataElement)
                collDataElements = oExpectedBatchTotalsElement.FindAllChildElementsByName("ExpectedBatchTotal")
                If Not collDataElements Is Nothing Then
                    Dim oDataElement As DataElement
                    For Each oDataElement In collDataElements
                        Dim oExpectedBatchTotalElement As clsExpBatchTotalElement
                        oExpectedBatchTotalElement = New clsExpBatchTotalElement
                        oExpectedBatchTotalElement.DataElement = oDataElement
                        collExpBatchTotalElements.Add(oExpectedBatchTotalElement)
                    Next
                End If
            End If

            Return collExpBatchTotalElements
        End Get
    End Property
    ''' <summary>
    ''' Returns only the batch's top-level folders; nested folders are reached through
    ''' clsFolderElement.Folders.
    ''' </summary>
    Public ReadOnly Property Folders() As System.Collections.Generic.List(Of clsFolderElement)
        Get
            Dim collFolderElements As New System.Collections.Generic.List(Of clsFolderElement)
            Dim oFoldersElement As DataElement
            oFoldersElement = DataElement.FindSingleChildElementByName("Folders")
            If Not oFoldersElement.IsNull() Then
                Dim collDataElements As System.Collections.Generic.List(Of DataElement)
                collDataElements = oFoldersElement.FindAllChildElementsByName("Folder")
                If Not collDataElements Is Nothing Then
                    Dim oDataElement As DataElement
                    For Each oDataElement In collDataElements
                        Dim oFolderElement As clsFolderElement
                        oFolderElement = New clsFolderElement
                        oFolderElement.DataElement = oDataElement
                        collFolderElements.Add(oFolderElement)
                    Next
                End If
            End If

            Return collFolderElements
        End Get
    End Property
    ''' <summary>
    ''' Returns only the documents directly under the batch's Documents container. Documents inside
    ''' folders are left out here; see DocumentPages for pages from both places.
    ''' </summary>
    Public ReadOnly Property Documents() As System.Collections.Generic.List(Of clsDocumentElement)
        Get
            Dim collDocumentElements As New System.Collections.Generic.List(Of clsDocumentElement)
            Dim oDocumentsElement As DataElement
            oDocumentsElement = Me.DataElement.FindSingleChildElementByName("Documents")
            If Not oDocumentsElement.IsNull() Then
                Dim collDataElements As System.Collections.Generic.List(Of DataElement)
                collDataElements = oDocumentsElement.FindAllChildElementsByName("Document")
                If Not collDataElements Is Nothing Then
                    Dim oDataElement As DataElement
                    For Each oDataElement In collDataElements
                        Dim oDocumentElement As clsDocumentElement
                        oDocumentElement = New clsDocumentElement
                        oDocumentElement.DataElement = oDataElement
                        collDocumentElements.Add(oDocumentElement)
                    Next
                End If
            End If
            Return collDocumentElements
        End Get
    End Property

    ''' <summary>
    ''' Collects pages in two passes: first those of documents directly under the batch, then those
    ''' of documents found under Folders. Batch-level pages therefore come first in the list.
    ''' </summary>
    Public ReadOnly Property DocumentPages() As System.Collections.Generic.List(Of clsPageElement)
        Get

            Dim collPageElements = New System.Collections.Generic.List(Of clsPageElement)

            Dim collDataElements As System.Collections.Generic.List(Of DataElement) = Nothing
            ' The path names each level, so only Page elements under Documents/Document/Pages of
            ' this batch match.
            collDataElements = DataElement.FindAllChildElementsByName("Documents/Document/Pages/Page")
            AddPageElements(collPageElements, collDataElements)

            ' Read as an XPath-style path, the doubled slash matches any depth between Folders and
            ' Documents, so pages in nested folders are included too.
            collDataElements = DataElement.FindAllChildElementsByName("Folders//Documents/Document/Pages/Page")
            AddPageElements(collPageElements, collDataElements)

            ' Assigning to the property name sets the Get's return value in VB.
            DocumentPages = collPageElements
        End Get
    End Property

    ''' <summary>
    ''' Unlike DocumentPages, this reads only a Pages container attached directly to the batch
    ''' element.
    ''' </summary>
    Public ReadOnly Property Pages() As System.Collections.Generic.List(Of clsPageElement)
        Get
            Dim collPageElements As New System.Collections.Generic.List(Of clsPageElement)
            Dim oPagesElement As DataElement
            oPagesElement = DataElement.FindSingleChildElementByName("Pages")
            If Not oPagesElement.IsNull() Then
                Dim collDataElements As System.Collections.Generic.List(Of DataElement)
                collDataElements = oPagesElement.FindAllChildElementsByName("Page")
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

            Return collPageElements
        End Get
    End Property
    Public ReadOnly Property EnableSingleDocProcessing() As Boolean
        Get
            Return Me.DataElement.GetBooleanAttribute("EnableSingleDocProcessing")
        End Get
    End Property

    ''' <summary>
    ''' Appends one new clsPageElement for each data element to the list passed in, changing that
    ''' list in place.
    ''' </summary>
    Private Sub AddPageElements(ByVal collPageElements As System.Collections.Generic.List(Of clsPageElement), ByVal collDataElements As System.Collections.Generic.List(Of DataElement))
        For Each oDataElement As DataElement In collDataElements
            Dim oPageElement As clsPageElement
            oPageElement = New clsPageElement
            oPageElement.DataElement = oDataElement
            collPageElements.Add(oPageElement)
        Next
    End Sub
End Class
