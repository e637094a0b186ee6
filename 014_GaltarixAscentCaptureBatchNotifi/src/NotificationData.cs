/*
 * Describes one notification as an integer ID, a reason string and an array of MacroExpansion
 * entries. It is the element type held by KFSNotification.NotificationList.
 */
using System.Xml.Serialization;

namespace Galtarix.AscentCapture.BatchNotification
{
    /// <summary>
    /// XmlType makes XML serialization name this type Notification instead of NotificationData.
    /// </summary>
    [XmlType(TypeName="Notification")]
    public class NotificationData
    {
        private int m_iID;
        public int ID
        {
            get
            {
                return m_iID;
            }
            set
            {
                m_iID = value;
            }
        }

        private string m_notificationReason = null;
        public string Reason
        {
            get
            {
                return m_notificationReason;
            }
            set
            {
                m_notificationReason = value;
            }
        }
        
        /// <summary>
        /// This field has no initializer but still defaults to null, just as m_iID defaults to
        /// zero.
        /// </summary>
        private MacroExpansion[] m_macroExpansionList;
        public MacroExpansion[] MacroExpansionList
        {
            get
            {
                return m_macroExpansionList;
            }
            set
            {
                m_macroExpansionList = value;
            }
        }
    }
}
