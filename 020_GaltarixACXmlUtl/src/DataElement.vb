Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices


''' <summary>
''' COM-visible wrapper around one XmlElement and the XmlDocument it lives in.
''' ClassInterfaceType.None means COM clients reach it only through IDataElement. Wrappers made by
''' navigation or creation share the parent's document, so edits through any of them change the same
''' tree.
''' </summary>
<ComVisible(True), Guid("59CA4708-3C70-4293-B328-8ADB4C6BC447"), ClassInterface(ClassInterfaceType.None), ProgId("Galtarix.ACXmlUtl.DataElement")> _
Public Class DataElement
	Implements IDataElement

	''' <summary>
	''' Shared by every wrapper derived from the same load. It is needed to create new elements and
	''' to save.
	''' </summary>
	Private m_oXmlDoc As XmlDocument
	''' <summary>
	''' Nothing means a null element, as after a failed FindChildElementByName or after Delete;
	''' IsNull reports this.
	''' </summary>
	Private m_oXmlElement As XmlElement

	''' <summary>
	''' Points a fresh wrapper at an existing node of an existing document without building a new
	''' document.
	''' </summary>
	Friend Sub Init(ByRef oDoc As XmlDocument, ByRef oElement As XmlElement)
		m_oXmlDoc = oDoc
		m_oXmlElement = oElement
	End Sub

	''' <summary>
	''' Replaces any current document; for example "Item" yields a new document whose root is
	''' &lt;Item/&gt;. The name is not escaped, so it must be a valid XML name or LoadXml throws.
	''' </summary>
	Sub InitElement(ByVal strElementName As String) Implements IDataElement.InitElement
		XmlString = "<" & strElementName & "/>"
	End Sub

	Private Sub Cleanup()
		m_oXmlDoc = Nothing
		m_oXmlElement = Nothing
	End Sub

	Friend ReadOnly Property XmlElement() As XmlElement
		Get
			Return m_oXmlElement
		End Get
	End Property

	Property XmlString() As String Implements IDataElement.XmlString
		Get
			Return m_oXmlElement.OuterXml
		End Get
		Set(ByVal Value As String)
			' Builds a brand-new document and parses Value into it. Other wrappers taken from the
			' previous document keep pointing at the old tree.
			InitDoc()
			m_oXmlDoc.LoadXml(Value)
			SetMasterElement()
		End Set
	End Property

	Property Text() As String Implements IDataElement.Text
		Get
			Return GetText(String.Empty)
		End Get
		Set(ByVal Value As String)
			' Setting InnerText replaces every child node, including child elements, with a single
			' text node.
			m_oXmlElement.InnerText = Value
		End Set
	End Property

	Property StringAttribute(ByVal strAttributeName As String) As String
		Get
			Return GetStringAttribute(strAttributeName, String.Empty)
		End Get
		Set(ByVal Value As String)
			' The attribute setters quietly do nothing on a null element, while the getters
			' dereference it and throw.
			If Not m_oXmlElement Is Nothing Then m_oXmlElement.SetAttribute(strAttributeName, Value)
		End Set
	End Property

	Property LongAttribute(ByVal strAttributeName As String) As Integer Implements IDataElement.LongAttribute
		Get
			Return GetLongAttribute(strAttributeName, 0)
		End Get
		Set(ByVal Value As Integer)
			If Not m_oXmlElement Is Nothing Then m_oXmlElement.SetAttribute(strAttributeName, Value)
		End Set
	End Property

	Property DoubleAttribute(ByVal strAttributeName As String) As Double Implements IDataElement.DoubleAttribute
		Get
			Return GetDoubleAttribute(strAttributeName, 0.0)
		End Get
		Set(ByVal Value As Double)
			' The implicit Double-to-String conversion here and Double.TryParse in the getter both
			' follow the current culture, so a file written under one decimal separator may not
			' read back the same value under another.
			If Not m_oXmlElement Is Nothing Then m_oXmlElement.SetAttribute(strAttributeName, Value)
		End Set
	End Property

	Property BoolAttribute(ByVal strAttributeName As String) As Boolean Implements IDataElement.BoolAttribute
		Get
			Return GetBoolAttribute(strAttributeName, False)
		End Get
		Set(ByVal Value As Boolean)
			' Booleans are stored as "1" or "0", not "true"/"false". The getter treats any nonzero
			' integer as True.
			LongAttribute(strAttributeName) = If(Value, 1, 0)
		End Set
	End Property

	ReadOnly Property ElementName() As String Implements IDataElement.ElementName
		Get
			Return m_oXmlElement.Name
		End Get
	End Property

	ReadOnly Property IsNull() As Boolean Implements IDataElement.IsNull
		Get
			Return m_oXmlElement Is Nothing
		End Get
	End Property

	''' <summary>
	''' Only element children are returned; text, comment and other nodes are skipped. Each call
	''' builds new wrappers over the same nodes.
	''' </summary>
	ReadOnly Property ChildElements() As System.Collections.Generic.List(Of IDataElement)
		Get
			Dim coll As New System.Collections.Generic.List(Of IDataElement)
			Dim oNodeList As XmlNodeList = m_oXmlElement.ChildNodes

			For Each typedNode As XmlElement In oNodeList.OfType(Of XmlElement)()
				Dim newDE As New DataElement
				newDE.Init(m_oXmlDoc, typedNode)
				coll.Add(newDE)
			Next

			Return coll
		End Get
	End Property

	''' <summary>
	''' This is what IDataElement.ChildElements returns to COM callers: the same child elements,
	''' wrapped in a CollectionAdapter.
	''' </summary>
	Private ReadOnly Property ChildElements_VBA() As Galtarix.VBA.Interop.Collection Implements IDataElement.ChildElements
		Get
			Dim coll As New CollectionAdapter
			Dim oNodeList As XmlNodeList = m_oXmlElement.ChildNodes

			For Each typedNode As XmlElement In oNodeList.OfType(Of XmlElement)()
				Dim newDE As New DataElement
				newDE.Init(m_oXmlDoc, typedNode)
				coll.Add(newDE)
			Next

			Return coll
		End Get
	End Property

	Sub LoadFromFile(ByVal strXmlFile As String) Implements IDataElement.LoadFromFile
		InitDoc()

		Dim oSettings As New XmlReaderSettings
		' DTDs may be parsed, but with no XmlResolver no external DTD or entity is fetched.
		oSettings.ProhibitDtd = False
		oSettings.XmlResolver = Nothing
		Using oReader As XmlReader = XmlReader.Create(strXmlFile, oSettings)
			m_oXmlDoc.Load(oReader)
		End Using

		SetMasterElement()
	End Sub

	Sub SaveToFile(ByVal strXmlFile As String) Implements IDataElement.SaveToFile
		' Saves the whole shared document, so calling this on a child element still writes the
		' full tree.
		m_oXmlDoc.Save(strXmlFile)
	End Sub

	Private Sub InitDoc()
		Cleanup()
		m_oXmlDoc = New XmlDocument
		m_oXmlDoc.XmlResolver = Nothing
		' Insignificant whitespace is discarded on load, so formatting whitespace does not appear
		' as text nodes.
		m_oXmlDoc.PreserveWhitespace = False
	End Sub

	Private Sub SetMasterElement()
		m_oXmlElement = m_oXmlDoc.DocumentElement
	End Sub

	Function GetText(ByVal strDefault As String) As String Implements IDataElement.GetText
		' InnerText joins the text of all descendants. Missing and empty text both fall back to
		' strDefault.
		Dim strTemp As String = m_oXmlElement.InnerText
		If String.IsNullOrEmpty(strTemp) Then strTemp = strDefault
		Return strTemp
	End Function

	Function GetStringAttribute(ByVal strAttributeName As String, ByVal strDefault As String) As String Implements IDataElement.GetStringAttribute
		' GetAttribute returns an empty string for an absent attribute, so absent and empty-valued
		' attributes both give strDefault.
		Dim strTemp As String = m_oXmlElement.GetAttribute(strAttributeName)
		If String.IsNullOrEmpty(strTemp) Then strTemp = strDefault
		Return strTemp
	End Function

	Function GetLongAttribute(ByVal strAttributeName As String, ByVal lDefault As Integer) As Integer Implements IDataElement.GetLongAttribute
		Dim lTemp As Integer = lDefault
		' "12" gives 12, while "3.5", "abc" or an absent attribute give lDefault. On failure
		' TryParse sets lTemp to 0, which is why the Else branch returns lDefault rather than
		' lTemp.
		If Integer.TryParse(m_oXmlElement.GetAttribute(strAttributeName), lTemp) Then
			Return lTemp
		Else
			Return lDefault
		End If
	End Function

	Function GetDoubleAttribute(ByVal strAttributeName As String, ByVal dDefault As Double) As Double Implements IDataElement.GetDoubleAttribute
		Dim lTemp As Double = dDefault
		If Double.TryParse(m_oXmlElement.GetAttribute(strAttributeName), lTemp) Then
			Return lTemp
		Else
			Return dDefault
		End If
	End Function

	Function GetBoolAttribute(ByVal strAttributeName As String, ByVal bDefault As Boolean) As Boolean Implements IDataElement.GetBoolAttribute
		' The default is passed through as 1 or 0, so a missing or non-integer value such as
		' "true" returns bDefault. "2" or "-1" give True, and "0" gives False.
		Dim lResult As Integer = GetLongAttribute(strAttributeName, If(bDefault, 1, 0))
		Return lResult <> 0
	End Function

	Sub DeleteAttribute(ByVal strAttributeName As String) Implements IDataElement.DeleteAttribute
		' Every error is ignored here, including a call on a null element.
		On Error Resume Next
		m_oXmlElement.RemoveAttribute(strAttributeName)
	End Sub

	Function AttributeExists(ByVal strAttributeName As String) As Boolean Implements IDataElement.AttributeExists
		Return m_oXmlElement.HasAttribute(strAttributeName)
	End Function

	Function FindChildElementByName(ByVal strElementName As String) As DataElement
		' strElementName is evaluated as an XPath expression relative to this element, so "a/b" or
		' "*" also work; only the first match is used.
		Dim refNode As XmlElement = m_oXmlElement.SelectSingleNode(strElementName)
		' Never returns Nothing; when nothing matches, the returned wrapper has IsNull True.
		Dim newDE As New DataElement
		If Not refNode Is Nothing Then newDE.Init(m_oXmlDoc, refNode)
		Return newDE
	End Function

	Private Function FindChildElementByName_VBA(ByVal strElementName As String) As IDataElement Implements IDataElement.FindChildElementByName
		Return FindChildElementByName(strElementName)
	End Function

	Function FindChildElementByAttribute(ByVal strElementName As String, ByVal strAttributeName As String, ByVal strValue As String) As IDataElement Implements IDataElement.FindChildElementByAttribute
		' For example ("Item", "id", "7") gives Item[@id="7"]. The element and attribute names are
		' inserted unescaped; only the value is quoted.
		Dim strXPath As String = strElementName & "[@" & strAttributeName & "=" & XPathLiteral(strValue) & "]"
		Return FindChildElementByName(strXPath)
	End Function

	''' <summary>
	''' Builds an XPath 1.0 string literal. Double quotes are used if the value has none, otherwise
	''' single quotes. If it contains both, concat is used: a"b'c becomes concat("a", '"', "b'c").
	''' </summary>
	Private Shared Function XPathLiteral(ByVal strValue As String) As String
		If strValue Is Nothing Then strValue = String.Empty
		If Not strValue.Contains("""") Then Return """" & strValue & """"
		If Not strValue.Contains("'") Then Return "'" & strValue & "'"
		Return "concat(""" & strValue.Replace("""", """, '""', """) & """)"
	End Function

	Function FindChildElementsByName(ByVal strElementName As String) As System.Collections.Generic.List(Of DataElement)
		Dim coll As New System.Collections.Generic.List(Of DataElement)

		' All matches of the relative XPath, in document order, each wrapped in a new DataElement.
		Dim oNodeList As XmlNodeList = m_oXmlElement.SelectNodes(strElementName)

		For Each typedNode As XmlElement In oNodeList
			Dim newDE As New DataElement
			newDE.Init(m_oXmlDoc, typedNode)
			coll.Add(newDE)
		Next

		Return coll
	End Function

	''' <summary>
	''' The COM-facing version of FindChildElementsByName, returning a CollectionAdapter.
	''' </summary>
	Private Function FindChildElementsByName_VBA(ByVal strElementName As String) As Galtarix.VBA.Interop.Collection Implements IDataElement.FindChildElementsByName
		Dim coll As New CollectionAdapter

		Dim oNodeList As XmlNodeList = m_oXmlElement.SelectNodes(strElementName)

		For Each typedNode As XmlElement In oNodeList
			Dim newDE As New DataElement
			newDE.Init(m_oXmlDoc, typedNode)
			coll.Add(newDE)
		Next

		Return coll
	End Function

	Sub Delete() Implements IDataElement.Delete
		Dim oParent As XmlNode = m_oXmlElement.ParentNode
		' Detaches the node and nulls this wrapper. Other wrappers for the same node still
		' reference the detached node.
		If Not oParent Is Nothing Then oParent.RemoveChild(m_oXmlElement)
		Cleanup()
	End Sub

	Function CreateChildElement(ByVal strElementName As String) As DataElement
		' Created by the shared document so it can be appended; it goes after all existing
		' children.
		Dim refChild As XmlElement = m_oXmlDoc.CreateElement(strElementName)
		m_oXmlElement.AppendChild(refChild)

		Dim newDE As New DataElement
		newDE.Init(m_oXmlDoc, refChild)

		Return newDE
	End Function

	Private Function CreateChildElement_VBA(ByVal strElementName As String) As IDataElement Implements IDataElement.CreateChildElement
		Return CreateChildElement(strElementName)
	End Function

	Function CopyElement() As DataElement
		' A deep copy attached nowhere; SaveToFile omits it until it is placed with
		' AppendChildElement, MoveElementAfter, MoveToBack or MoveToFont.
		Dim oElementCopy As XmlElement = CType(m_oXmlElement.CloneNode(True), XmlElement)

		Dim newDE As New DataElement
		newDE.Init(m_oXmlDoc, oElementCopy)

		Return newDE
	End Function

	Private Function CopyElement_VBA() As IDataElement Implements IDataElement.CopyElement
		Return CopyElement()
	End Function

	Sub MoveElementAfter(ByVal oAfterSib As DataElement)
		Dim oRefNode As XmlNode = oAfterSib.XmlElement
		Dim oNextNode As XmlNode = oRefNode.NextSibling
		Dim oParent As XmlNode = oRefNode.ParentNode
		' InsertBefore first removes the node from its current position. A Nothing reference
		' appends at the end, so moving after the last sibling works.
		oParent.InsertBefore(m_oXmlElement, oNextNode)
	End Sub

	Sub MoveElementAfter(ByVal oAfterSib As IDataElement) Implements IDataElement.MoveElementAfter
		' COM callers pass IDataElement; the cast succeeds only if the object is a DataElement.
		MoveElementAfter(CType(oAfterSib, DataElement))
	End Sub

	Sub MoveToFont(ByVal oParent As IDataElement) Implements IDataElement.MoveToFont
		Dim oPar As XmlElement = CType(oParent, DataElement).XmlElement
		Dim oFirst As XmlNode = oPar.FirstChild
		' FirstChild may be a text or comment node, which the element is placed before. An empty
		' parent gives Nothing, and InsertBefore then appends.
		oPar.InsertBefore(m_oXmlElement, oFirst)
	End Sub

	Sub MoveToBack(ByVal oParent As IDataElement) Implements IDataElement.MoveToBack
		Dim oPar As XmlElement = CType(oParent, DataElement).XmlElement
		oPar.AppendChild(m_oXmlElement)
	End Sub

	Function AppendChildElement(ByVal delChild As IDataElement) As IDataElement Implements IDataElement.AppendChildElement
		Dim delCh As XmlElement = CType(delChild, DataElement).XmlElement
		' Moves the node rather than copying it. It must belong to the same document, or
		' AppendChild throws ArgumentException.
		m_oXmlElement.AppendChild(delCh)

		Dim newDE As New DataElement
		newDE.Init(m_oXmlDoc, delCh)

		Return newDE
	End Function

	Sub AppendChildElements(ByVal oDelFrom As IDataElement) Implements IDataElement.AppendChildElements
		' oDelFrom.ChildElements resolves through IDataElement to a CollectionAdapter snapshot
		' built before the loop, so moving children out during the loop skips none of them.
		For Each delChild As DataElement In oDelFrom.ChildElements
			AppendChildElement(delChild)
		Next
	End Sub

End Class
