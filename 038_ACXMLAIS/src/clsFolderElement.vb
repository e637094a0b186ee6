' Wraps one Folder XML element and the tree beneath it: its folder class name, its documents, its
' index fields and any nested folders. Each collection property finds a named container child,
' wraps each matching child in a new typed object and returns a new list, which is empty when
' nothing is there. Because Folders returns clsFolderElement objects, callers walk nested folders
' by reading Folders again on each result.
Imports Galtarix.RENLETEC.Xml
Class clsFolderElement
    Inherits clsXmlAIElement
    ''' <summary>
    ''' Reports whether FolderClassName exists, since the getter alone cannot distinguish an absent
    ''' attribute.
    ''' </summary>
    Public ReadOnly Property FolderClassSpecified() As Boolean
        Get
            Return DataElement.AttributeExists("FolderClassName")
        End Get
    End Property
    Public ReadOnly Property FolderClassName() As String
        Get
            Return DataElement.GetStringAttribute("FolderClassName")
        End Get
    End Property
    ''' <summary>
    ''' Returns the documents directly inside this folder's Documents container; documents of nested
    ''' folders need a walk through Folders.
    ''' </summary>
    Public ReadOnly Property Documents() As System.Collections.Generic.List(Of clsDocumentElement)
        Get
            Dim collDocumentElements As New System.Collections.Generic.List(Of clsDocumentElement)
            Dim oDocumentsElement As DataElement
            oDocumentsElement = DataElement.FindSingleChildElementByName("Documents")
            ' A null container means this folder holds no Documents element, and the empty list is
            ' returned.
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
                    Next oDataElement
                End If
            End If

            ' Assigning to the property name sets the Get's return value, the same as Return.
            Documents = collDocumentElements
        End Get
    End Property
    ''' <summary>
    ''' Returns folder-level index fields, read from IndexFields/IndexField under this folder
    ''' element.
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
                        ' Each wrapper is new and bound to the found data element, so two reads
                        ' give distinct lists and objects.
                        oIndexFieldElement = New clsIndexFieldElement
                        oIndexFieldElement.DataElement = oDataElement
                        collIndexFieldElements.Add(oIndexFieldElement)
                    Next oDataElement
                End If
            End If

            IndexFields = collIndexFieldElements
        End Get
    End Property
    ''' <summary>
    ''' Returns only direct child folders. Reading Folders on each result descends one more level,
    ''' so a recursive walk is needed to reach full depth.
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
End Class
