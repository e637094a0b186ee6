/*
 * Holds notification settings as plain data: a service URL, an API key and a list of
 * NotificationData entries. Each property reads and writes its backing field directly, so every
 * value starts null and setters store what they are given with no checks.
 */
namespace Galtarix.AscentCapture.BatchNotification
{
    public class KFSNotification
    {
        private string m_strServiceURL = null;
        public string ServiceURL
        {
            get
            {
                return m_strServiceURL;
            }
            set
            {
                m_strServiceURL = value;
            }

        }

        private string m_strAPIKey = null;
        public string APIKey
        {
            get
            {
                return m_strAPIKey;
            }
            set
            {
                m_strAPIKey = value;
            }
        }

        /// <summary>
        /// The array reference is kept as passed, so changes made to its elements by the caller
        /// show through this property.
        /// </summary>
        private NotificationData[] m_notificationList = null;
        public NotificationData[] NotificationList
        {
            get
            {
                return m_notificationList;
            }
            set
            {
                m_notificationList = value;
            }
        }
        
    }
}
