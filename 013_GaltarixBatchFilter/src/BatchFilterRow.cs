/*
 * Row carrying the filter XML built for one user and process pair; the base batch class name is
 * always an empty string.
 */
namespace Galtarix.BatchFilter
{
    public class BatchFilterRow : BatchClassFilterRow
    {
        private string m_strFilterXmlString;
        public string FilterXmlString
        {
            get { return m_strFilterXmlString; }
        }

        public BatchFilterRow(string strUserID, int nProcessID, string strFilterXmlString)
            : base(strUserID, "", nProcessID)
        {
            m_strFilterXmlString = strFilterXmlString;
        }
    }
}
