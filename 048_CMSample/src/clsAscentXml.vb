Imports Galtarix.DBLite
Imports Galtarix.MSXML.Interop

''' <summary>
''' Reads and changes the capture runtime's XML exchange files (their shape: Galtarix.DBLite): the
''' runtime file, a batch with its loose pages and its documents, and the documents file, which
''' holds the documents opened by range.
''' </summary>
Friend Class clsAscentXml
    ''' <summary>The file whose document makes a new attribute.</summary>
    Public Enum acxXmlType
        acxRuntimeType
        acxDocumentType
    End Enum

    Private m_oRuntime As DOMDocument
    Private m_oRuntimeDocuments As DOMDocument

    Public WriteOnly Property XmlRuntimeFile() As String
        Set(ByVal Value As String)
            m_oRuntime = Load(Value)
        End Set
    End Property

    Public WriteOnly Property XmlRuntimeDocumentsFile() As String
        Set(ByVal Value As String)
            m_oRuntimeDocuments = Load(Value)
        End Set
    End Property

    Public ReadOnly Property XmlRuntime() As DOMDocument
        Get
            Return m_oRuntime
        End Get
    End Property

    Public ReadOnly Property XmlRuntimeDocuments() As DOMDocument
        Get
            Return m_oRuntimeDocuments
        End Get
    End Property

    Public Function GetBatch() As IXMLDOMNode
        Return m_oRuntime.selectSingleNode("/AscentCaptureRuntime/Batch")
    End Function

    ''' <summary>The Documents node of the documents file when one is read, else of the runtime file.</summary>
    Public Function GetDocumentsNode() As IXMLDOMNode
        Return If(m_oRuntimeDocuments, m_oRuntime).selectSingleNode("/AscentCaptureRuntime/Batch/Documents")
    End Function

    Public Function GetDocuments() As IXMLDOMNodeList
        Return GetDocumentsNode().selectNodes("Document")
    End Function

    Public Function GetLoosePagesNode() As IXMLDOMNode
        Return m_oRuntime.selectSingleNode("/AscentCaptureRuntime/Batch/Pages")
    End Function

    Public Function GetLoosePages() As IXMLDOMNodeList
        Return GetLoosePagesNode().selectNodes("Page")
    End Function

    ''' <summary>A new element of the runtime file, not yet placed.</summary>
    Public Function CreateElement(ByVal strName As String) As IXMLDOMElement
        Return m_oRuntime.createElement(strName)
    End Function

    ''' <summary>Sets an attribute of a node of the runtime file or of the documents file (eType).</summary>
    Public Sub SetAttribute(ByVal oNode As IXMLDOMNode, ByVal strName As String, ByVal strValue As String, ByVal eType As acxXmlType)
        Dim oAttribute As IXMLDOMAttribute = If(eType = acxXmlType.acxRuntimeType, m_oRuntime, m_oRuntimeDocuments).createAttribute(strName)
        oAttribute.value = strValue
        oNode.attributes.setNamedItem(oAttribute)
    End Sub

    ''' <summary>The full name of a page's image file: a name without a folder lies in the batch's image folder.</summary>
    Public Function GetImageFile(ByVal oPage As IXMLDOMNode, ByVal oBatch As RuntimeBatch) As String
        Return IO.Path.Combine(oBatch.ImageFolder, CStr(CType(oPage, IXMLDOMElement).getAttribute("ImageFile")))
    End Function

    Public Sub WriteXmlRuntimeFile(ByVal strFile As String)
        m_oRuntime.save(strFile)
    End Sub

    Private Shared Function Load(ByVal strFile As String) As DOMDocument
        Dim oXml As New DOMDocument()
        If Not oXml.load(strFile) Then Throw New IO.InvalidDataException("The exchange file " & strFile & " cannot be read.")
        Return oXml
    End Function
End Class
