' Wraps the root import-session element. It loads and saves the whole XML, exposes session-wide
' settings and last-error attributes, and leads to the batches. The tree is walked top down from
' here: Batches first, then each batch's folders, documents, pages, index fields and tables.
Imports System.Xml
Imports Galtarix.RENLETEC.Xml

Class clsImportSessionElement
    Inherits clsXmlAIElement

    ''' <summary>
    ''' Reads or replaces the whole wrapped element as an XML string, an alternative to LoadFromFile
    ''' for in-memory input.
    ''' </summary>
    Public Property XmlString() As String
        Get
            Return Me.DataElement.GetXmlString
        End Get
        Set(ByVal Value As String)
            Me.DataElement.SetXmlString(Value)
        End Set
    End Property
    Public ReadOnly Property UserID() As String
        Get
            Return Me.DataElement.GetStringAttribute("UserID")
        End Get
    End Property
    Public ReadOnly Property Password() As String
        Get
            Return Me.DataElement.GetStringAttribute("Password")
        End Get
    End Property
    ''' <summary>
    ''' PasswordSet and DeleteBatchOnErrorSet report whether the attribute is present, so defaults
    ''' can be applied when it is missing.
    ''' </summary>
    Public ReadOnly Property PasswordSet() As Boolean
        Get
            Return DataElement.AttributeExists("Password")
        End Get
    End Property
    Public ReadOnly Property DeleteBatchOnError() As Boolean
        Get
            Return Me.DataElement.GetBooleanAttribute("DeleteBatchOnError")
        End Get
    End Property
    Public ReadOnly Property DeleteBatchOnErrorSet() As Boolean
        Get
            Return DataElement.AttributeExists("DeleteBatchOnError")
        End Get
    End Property
    Public ReadOnly Property LogFileName() As String
        Get
            Return Me.DataElement.GetStringAttribute("LogFileName")
        End Get
    End Property
    ''' <summary>
    ''' CInt narrows the stored long; a value outside the Integer range raises OverflowException.
    ''' </summary>
    Public ReadOnly Property LastErrorCode() As Integer
        Get
            Return CInt(Me.DataElement.GetLongAttribute("LastErrorCode"))
        End Get
    End Property
    Public ReadOnly Property LastErrorMessage() As String
        Get
            Return Me.DataElement.GetStringAttribute("LastErrorMessage")
        End Get
    End Property
    Public ReadOnly Property Batches() As System.Collections.Generic.List(Of clsBatchElement)
        Get
            Dim collBatchElements As New System.Collections.Generic.List(Of clsBatchElement)
            Dim oBatchesElement As DataElement
            oBatchesElement = DataElement.FindSingleChildElementByName("Batches")
            ' With no Batches container, an empty list is returned.
            If Not oBatchesElement.IsNull() Then
                Dim collDataElements As System.Collections.Generic.List(Of DataElement)
                collDataElements = oBatchesElement.FindAllChildElementsByName("Batch")
                If Not collDataElements Is Nothing Then
                    Dim oDataElement As DataElement
                    For Each oDataElement In collDataElements
                        Dim oBatchElement As clsBatchElement
                        oBatchElement = New clsBatchElement
                        oBatchElement.DataElement = oDataElement
                        collBatchElements.Add(oBatchElement)
                    Next
                End If
            End If

            Return collBatchElements
        End Get
    End Property
    ''' <summary>
    ''' ValidationType.None requests no DTD or schema validation during the load.
    ''' </summary>
    Public Sub LoadFromFile(ByVal strFileName As String)
        DataElement.LoadFromFile(strFileName, ValidationType.None)
    End Sub
    ''' <summary>
    ''' Writes the wrapped element out to the given file through DataElement.Save.
    ''' </summary>
    Public Sub SaveToFile(ByVal strFileName As String)
        DataElement.Save(strFileName)
    End Sub
End Class
