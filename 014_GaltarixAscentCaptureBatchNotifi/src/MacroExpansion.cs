/*
 * Carries one macro as three strings: its key, its raw value and its expanded value. The class has
 * no XML attributes of its own, so XML serialization uses each public property name as the element
 * name.
 */
using System.Xml.Serialization;

namespace Galtarix.AscentCapture.BatchNotification
{
    public class MacroExpansion
    {
        private string m_strKey = null;
        public string Key
        {
            get
            {
                return m_strKey;
            }
            set
            {
                m_strKey = value;
            }
        }
        
        private string m_strValue = null;
        public string Value
        {
            get
            {
                return m_strValue;
            }
            set
            {
                m_strValue = value;
            }
        }

        /// <summary>
        /// ExpandedValue is stored separately from Value, so a single entry keeps both the
        /// unexpanded and the expanded form.
        /// </summary>
        private string m_strExpandedValue = null;
        public string ExpandedValue
        {
            get
            {
                return m_strExpandedValue;
            }
            set
            {
                m_strExpandedValue = value;
            }
        }
    }
}
