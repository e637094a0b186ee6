/*
 * Immutable record holding a user ID, a process ID and one batch class name, all set once through
 * the constructor and read through get-only properties.
 */
namespace Galtarix.BatchFilter
{
    public class BatchClassFilterRow
    {
        private string m_strUserID;
        public string UserID
        {
            get { return m_strUserID; }
        }

        /// <summary>
        /// Read by BatchFilterUpgrade.GetBatchFilters, which collects these names per user and
        /// process pair.
        /// </summary>
        private string m_strBatchClasName;
        public string BatchClasName
        {
            get { return m_strBatchClasName; }
        }

        private int m_nProcessID;
        public int ProcessID
        {
            get { return m_nProcessID; }
        }

        public BatchClassFilterRow(string strUserID, string strBatchClasName, int nProcessID)
        {
            m_strUserID = strUserID;
            m_strBatchClasName = strBatchClasName;
            m_nProcessID = nProcessID;
        }

    }
}
