Imports System.Runtime.InteropServices

''' <summary>
''' A dual interface, callable early-bound through the vtable or late-bound through IDispatch. The
''' fixed GUID identifies it in COM registration, and declaration order fixes the vtable slots, so
''' new members belong at the end.
''' </summary>
<Guid("3528BD07-FD91-4DAC-90C2-E7E34E20D438"), ComVisible(True), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IDataElement

	Sub InitElement(ByVal strElementName As String)
	''' <summary>
	''' Setting replaces the whole backing document.
	''' </summary>
	Property XmlString() As String
	Function GetText(ByVal strDefault As String) As String
	Property Text() As String
	Function GetStringAttribute(ByVal strAttributeName As String, ByVal strDefault As String) As String

	Function GetLongAttribute(ByVal strAttributeName As String, ByVal lDefault As Integer) As Integer
	Property LongAttribute(ByVal strAttributeName As String) As Integer

	Function GetDoubleAttribute(ByVal strAttributeName As String, ByVal dDefault As Double) As Double
	Property DoubleAttribute(ByVal strAttributeName As String) As Double

	Function GetBoolAttribute(ByVal strAttributeName As String, ByVal bDefault As Boolean) As Boolean
	Property BoolAttribute(ByVal strAttributeName As String) As Boolean

	Sub DeleteAttribute(ByVal strAttributeName As String)
	Function AttributeExists(ByVal strAttributeName As String) As Boolean
	ReadOnly Property ElementName() As String
	ReadOnly Property IsNull() As Boolean
	''' <summary>
	''' The argument is an XPath relative to the element. No match returns an object whose IsNull is
	''' True rather than Nothing.
	''' </summary>
	Function FindChildElementByName(ByVal strElementName As String) As IDataElement
	Function FindChildElementByAttribute(ByVal strElementName As String, ByVal strAttributeName As String, ByVal strValue As String) As IDataElement
	''' <summary>
	''' The collection holds IDataElement objects wrapping the matched nodes at the time of the
	''' call.
	''' </summary>
	Function FindChildElementsByName(ByVal strElementName As String) As Galtarix.VBA.Interop.Collection
	Sub Delete()
	Function CreateChildElement(ByVal strElementName As String) As IDataElement
	Function CopyElement() As IDataElement
	Sub MoveElementAfter(ByVal oAfterSib As IDataElement)
	Sub MoveToBack(ByVal oParent As IDataElement)
	Sub LoadFromFile(ByVal strXmlFile As String)
	Sub SaveToFile(ByVal strXmlFile As String)
	''' <summary>
	''' A fresh snapshot of the element children on each call.
	''' </summary>
	ReadOnly Property ChildElements() As Galtarix.VBA.Interop.Collection
	Function AppendChildElement(ByVal delChild As IDataElement) As IDataElement
	Sub AppendChildElements(ByVal oDelFrom As IDataElement)
	''' <summary>
	''' Places this element as the first child of oParent.
	''' </summary>
	Sub MoveToFont(ByVal oParent As IDataElement)

End Interface
