// Stand-in for the interop assembly of Microsoft's XML type library (COM MSXML, Galtarix.MSXML.Interop):
// its document object model over System.Xml, with the members that the suite calls (048). A node
// of the model wraps an XmlNode; a document's load answers false when the file cannot be read or
// parsed, as MSXML's does.
using System.Collections;
using System.Xml;

namespace Galtarix.MSXML.Interop
{
    public interface IXMLDOMNode
    {
        IXMLDOMNamedNodeMap attributes { get; }
        IXMLDOMNode appendChild(IXMLDOMNode newChild);
        IXMLDOMNodeList selectNodes(string queryString);
        IXMLDOMNode selectSingleNode(string queryString);
    }

    public interface IXMLDOMElement : IXMLDOMNode
    {
        /// <summary>The attribute's value, or null when the element has no such attribute.</summary>
        object getAttribute(string name);
        void setAttribute(string name, object value);
    }

    public interface IXMLDOMAttribute : IXMLDOMNode
    {
        object value { get; set; }
    }

    public interface IXMLDOMNodeList : IEnumerable
    {
        int length { get; }
        IXMLDOMNode item(int index);
    }

    public interface IXMLDOMNamedNodeMap
    {
        IXMLDOMNode getNamedItem(string name);
        IXMLDOMNode setNamedItem(IXMLDOMNode newItem);
    }

    public class DOMDocument : DOMNode
    {
        public DOMDocument() : base(new XmlDocument()) { }

        private XmlDocument Document { get { return (XmlDocument)Node; } }

        public bool load(object xmlSource)
        {
            try
            {
                // The source is cast straight to a string, a file path or URL; MSXML's load also
                // takes an IStream, a byte array or another DOM document, which here end in an
                // InvalidCastException.
                Document.Load((string)xmlSource);
                return true;
            }
            catch (System.Exception e) when (e is XmlException || e is System.IO.IOException || e is System.UnauthorizedAccessException)
            {
                // Only these three kinds of failure give false here; MSXML's load answers false on
                // any failed load and keeps the reason in parseError, which this stub does not
                // have.
                return false;
            }
        }

        public void save(object destination)
        {
            // Only a file path is taken; MSXML's save also writes to another DOM document or an
            // IStream, which here end in an InvalidCastException.
            Document.Save((string)destination);
        }

        public IXMLDOMElement createElement(string tagName)
        {
            return (IXMLDOMElement)Wrap(Document.CreateElement(tagName));
        }

        public IXMLDOMAttribute createAttribute(string name)
        {
            return (IXMLDOMAttribute)Wrap(Document.CreateAttribute(name));
        }
    }

    /// <summary>A node of the model; elements and attributes are of the classes below.</summary>
    public class DOMNode : IXMLDOMNode
    {
        internal readonly XmlNode Node;

        internal DOMNode(XmlNode oNode)
        {
            Node = oNode;
        }

        internal static IXMLDOMNode Wrap(XmlNode oNode)
        {
            if (oNode == null)
                return null;
            if (oNode is XmlElement)
                return new DOMElement(oNode);
            if (oNode is XmlAttribute)
                return new DOMAttribute(oNode);
            return new DOMNode(oNode);
        }

        public IXMLDOMNamedNodeMap attributes
        {
            get { return Node.Attributes == null ? null : new NamedNodeMap(Node.Attributes); }
        }

        public IXMLDOMNode appendChild(IXMLDOMNode newChild)
        {
            return Wrap(Node.AppendChild(((DOMNode)newChild).Node));
        }

        public IXMLDOMNodeList selectNodes(string queryString)
        {
            return new NodeList(Node.SelectNodes(queryString));
        }

        public IXMLDOMNode selectSingleNode(string queryString)
        {
            return Wrap(Node.SelectSingleNode(queryString));
        }

        private class NodeList : IXMLDOMNodeList
        {
            private readonly XmlNodeList m_oList;

            public NodeList(XmlNodeList oList) { m_oList = oList; }

            public int length { get { return m_oList.Count; } }

            public IXMLDOMNode item(int index) { return Wrap(m_oList[index]); }

            public IEnumerator GetEnumerator()
            {
                foreach (XmlNode oNode in m_oList)
                    yield return Wrap(oNode);
            }
        }

        private class NamedNodeMap : IXMLDOMNamedNodeMap
        {
            private readonly XmlAttributeCollection m_oMap;

            public NamedNodeMap(XmlAttributeCollection oMap) { m_oMap = oMap; }

            public IXMLDOMNode getNamedItem(string name) { return Wrap(m_oMap.GetNamedItem(name)); }

            public IXMLDOMNode setNamedItem(IXMLDOMNode newItem) { return Wrap(m_oMap.SetNamedItem(((DOMNode)newItem).Node)); }
        }
    }

    public class DOMElement : DOMNode, IXMLDOMElement
    {
        internal DOMElement(XmlNode oNode) : base(oNode) { }

        public object getAttribute(string name)
        {
            XmlAttribute oAttribute = ((XmlElement)Node).GetAttributeNode(name);
            return oAttribute == null ? null : oAttribute.Value;
        }

        public void setAttribute(string name, object value)
        {
            ((XmlElement)Node).SetAttribute(name, System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
        }
    }

    public class DOMAttribute : DOMNode, IXMLDOMAttribute
    {
        internal DOMAttribute(XmlNode oNode) : base(oNode) { }

        public object value
        {
            get { return Node.Value; }
            set { Node.Value = System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture); }
        }
    }
}
