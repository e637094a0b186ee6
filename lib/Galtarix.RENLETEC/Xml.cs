/*
 * Wraps an XmlDocument and one of its elements so that callers can read and write attributes, text
 * and children through typed helpers. Every wrapper returned by a lookup or by CreateChildElement
 * shares its source's document. A change made through a child therefore shows in the parent's XML,
 * and Save writes the whole document. A document comes from NewDoc, which sets no resolver, and is
 * either new with a named root, parsed from a string, or read from a file with optional
 * validation. Until then the element is null, and members that use it throw
 * NullReferenceException. Numeric attributes are read and written in the invariant culture, and a
 * missing or unparsable value falls back to a default.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;

namespace Galtarix.RENLETEC.Xml
{
    /// <summary>
    /// One element of an XML document (after 020's Galtarix.ACXmlUtl.DataElement). A DataElement
    /// made by the constructor holds no element (IsNull) until an XML string or file is loaded.
    /// Names passed to the Find...ByName/ByAttribute members are looked for among all descendants;
    /// FindSingle..., FindAll... and FindChildElementsByQuery take an XPath relative to the element.
    /// </summary>
    public class DataElement
    {
        /// <summary>
        /// The document that owns m_oXmlElement, shared by every wrapper made from it, so
        /// CreateChildElement can create nodes that belong here.
        /// </summary>
        private XmlDocument m_oXmlDoc;
        /// <summary>
        /// Null means IsNull; the loaders set it and Delete clears it.
        /// </summary>
        private XmlElement m_oXmlElement;

        public DataElement()
        {
        }

        /// <summary>A new document whose root element has the name.</summary>
        public DataElement(string strName)
        {
            m_oXmlDoc = NewDoc();
            m_oXmlElement = m_oXmlDoc.CreateElement(strName);
            m_oXmlDoc.AppendChild(m_oXmlElement);
        }

        /// <summary>The culture-independent format of dates in the suite's XML ("s": 2024-01-31T13:45:00).</summary>
        public static string GetDateFormat()
        {
            return "s";
        }

        /// <summary>
        /// Used by Wrap, CreateChildElement and FindSingleChildElementByName, so that results stay
        /// tied to the same document.
        /// </summary>
        private DataElement(XmlDocument oDoc, XmlElement oElement)
        {
            m_oXmlDoc = oDoc;
            m_oXmlElement = oElement;
        }

        private static XmlDocument NewDoc()
        {
            XmlDocument oDoc = new XmlDocument();
            // With no resolver, loading does not fetch external DTDs or entities.
            oDoc.XmlResolver = null;
            oDoc.PreserveWhitespace = false;
            return oDoc;
        }

        public bool IsNull()
        {
            return m_oXmlElement == null;
        }

        public void SetXmlString(string strXml)
        {
            XmlDocument oDoc = NewDoc();
            // LoadXml throws XmlException on malformed input before the fields are assigned, so a
            // failed parse keeps the previous document.
            oDoc.LoadXml(strXml);
            m_oXmlDoc = oDoc;
            m_oXmlElement = oDoc.DocumentElement;
        }

        /// <summary>The element's XML; indented when asked.</summary>
        public string GetXmlString(bool bIndent = false)
        {
            // OuterXml gives the element and all its descendants on one line; indented output goes
            // through an XmlWriter, which writes no declaration because the element is written
            // alone.
            if (!bIndent) return m_oXmlElement.OuterXml;
            StringWriter oWriter = new StringWriter(CultureInfo.InvariantCulture);
            XmlWriterSettings oSettings = new XmlWriterSettings { Indent = true, OmitXmlDeclaration = true };
            using (XmlWriter oXml = XmlWriter.Create(oWriter, oSettings))
                m_oXmlElement.WriteTo(oXml);
            return oWriter.ToString();
        }

        /// <summary>Loads a file, validated as the validation type asks, and holds its root element.</summary>
        public void LoadFromFile(string strFile, ValidationType eValidation)
        {
            XmlReaderSettings oSettings = new XmlReaderSettings();
            // DTDs are parsed so that ValidationType.DTD can work; with a null resolver, external
            // references are not fetched.
            oSettings.DtdProcessing = DtdProcessing.Parse;
            oSettings.XmlResolver = null;
            oSettings.ValidationType = eValidation;
            // With validation on, schemas given inline or through schemaLocation attributes are
            // also used.
            if (eValidation != ValidationType.None)
                oSettings.ValidationFlags |= System.Xml.Schema.XmlSchemaValidationFlags.ProcessInlineSchema
                                          | System.Xml.Schema.XmlSchemaValidationFlags.ProcessSchemaLocation;
            XmlDocument oDoc = NewDoc();
            using (XmlReader oReader = XmlReader.Create(strFile, oSettings))
                oDoc.Load(oReader);
            // Assigned only after Load succeeds, so a failed load leaves the previous element in
            // place.
            m_oXmlDoc = oDoc;
            m_oXmlElement = oDoc.DocumentElement;
        }

        public void Save(string strFile)
        {
            // Saves the whole document, even when called on a child wrapper.
            m_oXmlDoc.Save(strFile);
        }

        public string ElementText
        {
            // Reading joins the text of all descendants; setting replaces every child with a
            // single text node.
            get { return m_oXmlElement.InnerText; }
            set { m_oXmlElement.InnerText = value; }
        }

        public bool AttributeExists(string strName)
        {
            return m_oXmlElement.HasAttribute(strName);
        }

        public void DeleteAttribute(string strName)
        {
            m_oXmlElement.RemoveAttribute(strName);
        }

        public string GetStringAttribute(string strName, string strDefault = "")
        {
            // GetAttribute returns "" for a missing attribute, so a missing value and an empty one
            // both give strDefault.
            string str = m_oXmlElement.GetAttribute(strName);
            return string.IsNullOrEmpty(str) ? strDefault : str;
        }

        public int GetIntAttribute(string strName, int nDefault = 0)
        {
            int n;
            // A missing, empty, non-integer or out-of-range value gives nDefault; for example "12"
            // gives 12, while "1.5" gives 0 when no default is passed.
            return int.TryParse(m_oXmlElement.GetAttribute(strName), NumberStyles.Integer, CultureInfo.InvariantCulture, out n) ? n : nDefault;
        }

        public long GetLongAttribute(string strName, long lDefault = 0)
        {
            long l;
            return long.TryParse(m_oXmlElement.GetAttribute(strName), NumberStyles.Integer, CultureInfo.InvariantCulture, out l) ? l : lDefault;
        }

        /// <summary>A boolean is stored as a number (not 0 is true) or as true/false.</summary>
        public bool GetBooleanAttribute(string strName, bool bDefault = false)
        {
            bool b;
            // "true" or "false" in any case is taken as it stands; otherwise the value is read as
            // a number, so "2" gives true, "0" gives false, and a missing value gives bDefault
            // through 1 or 0.
            if (bool.TryParse(m_oXmlElement.GetAttribute(strName), out b)) return b;
            return GetLongAttribute(strName, bDefault ? 1 : 0) != 0;
        }

        public void SetStringAttribute(string strName, string strValue)
        {
            m_oXmlElement.SetAttribute(strName, strValue);
        }

        public void SetLongAttribute(string strName, long lValue)
        {
            m_oXmlElement.SetAttribute(strName, lValue.ToString(CultureInfo.InvariantCulture));
        }

        public void SetBooleanAttribute(string strName, bool bValue)
        {
            // Writes 1 or 0, which GetBooleanAttribute reads back through its number path.
            SetLongAttribute(strName, bValue ? 1 : 0);
        }

        public void SetDateAttribute(string strName, DateTime dtmValue)
        {
            // RoundtripKind keeps the value's Kind: UTC values end in Z, local values carry their
            // offset, and unspecified values carry neither.
            m_oXmlElement.SetAttribute(strName, XmlConvert.ToString(dtmValue, XmlDateTimeSerializationMode.RoundtripKind));
        }

        private List<DataElement> Wrap(XmlNodeList oNodes)
        {
            List<DataElement> coll = new List<DataElement>();
            foreach (XmlNode oNode in oNodes)
            {
                // Text, comment and other non-element nodes are skipped.
                if (oNode is XmlElement)
                    coll.Add(new DataElement(m_oXmlDoc, (XmlElement)oNode));
            }
            return coll;
        }

        private List<DataElement> Descendants(string strName)
        {
            // GetElementsByTagName searches descendants at any depth in document order, not only
            // direct children.
            return Wrap(m_oXmlElement.GetElementsByTagName(strName));
        }

        /// <summary>The first descendant with the name, or null.</summary>
        public DataElement FindChildElementByName(string strName)
        {
            List<DataElement> coll = Descendants(strName);
            return coll.Count > 0 ? coll[0] : null;
        }

        public IEnumerator FindChildElementsByName(string strName)
        {
            return Descendants(strName).GetEnumerator();
        }

        public IEnumerator FindChildElementsByAttribute(string strName, string strAttribute, string strValue)
        {
            // A missing attribute reads as "", so a strValue of "" also matches elements that lack
            // the attribute.
            return Descendants(strName).FindAll(o => o.m_oXmlElement.GetAttribute(strAttribute) == strValue).GetEnumerator();
        }

        public IEnumerator GetChildElements()
        {
            // Only direct children that are elements.
            return Wrap(m_oXmlElement.ChildNodes).GetEnumerator();
        }

        /// <summary>The first element at the XPath; an element that IsNull when there is none.</summary>
        public DataElement FindSingleChildElementByName(string strXPath)
        {
            XmlElement oElement = m_oXmlElement.SelectSingleNode(strXPath) as XmlElement;
            // When there is no match, or the match is not an element, the document is left null
            // too, so the result IsNull.
            return new DataElement(oElement == null ? null : m_oXmlDoc, oElement);
        }

        public List<DataElement> FindAllChildElementsByName(string strXPath)
        {
            // The XPath is evaluated relative to this element; Wrap drops any matched attributes
            // or text nodes.
            return Wrap(m_oXmlElement.SelectNodes(strXPath));
        }

        public List<DataElement> FindChildElementsByQuery(string strXPath)
        {
            return Wrap(m_oXmlElement.SelectNodes(strXPath));
        }

        public DataElement CreateChildElement(string strName)
        {
            // The child is created on the shared document and then appended, so it shows in this
            // element's XML and in Save.
            XmlElement oChild = m_oXmlDoc.CreateElement(strName);
            m_oXmlElement.AppendChild(oChild);
            return new DataElement(m_oXmlDoc, oChild);
        }

        public void DeleteChild(DataElement oChild)
        {
            // RemoveChild throws ArgumentException when oChild is not a direct child, for example
            // a deeper descendant found by FindChildElementByName.
            m_oXmlElement.RemoveChild(oChild.m_oXmlElement);
        }

        /// <summary>Removes the element from its document; it IsNull afterwards.</summary>
        public void Delete()
        {
            XmlNode oParent = m_oXmlElement.ParentNode;
            // ParentNode is null only for a detached element; a root element's parent is the
            // document, so the root is removed too.
            if (oParent != null) oParent.RemoveChild(m_oXmlElement);
            m_oXmlElement = null;
            m_oXmlDoc = null;
        }
    }
}
