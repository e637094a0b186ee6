using System;
using System.IO;
using System.Xml;
using Galtarix.IDorvolinDb;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.DorvolinDb
{
    /// <summary>
    /// The database configuration of the installation: the elements under the root of
    /// &lt;ServerPath&gt;\Config\DorvolinDb.xml (DBMS, DatabaseServer, DatabaseName, UserID,
    /// UserPassword, SqlAuthentication, BatchStorageOption, ...). A missing file or element reads
    /// as empty; DBMS is then "SQLite", the layer's own database.
    /// </summary>
    public class DorvolinConfig : IDorvolinConfig
    {
        private readonly string m_strFile = Path.Combine(AscentInfo.ServerPath, "Config", "DorvolinDb.xml");
        private readonly XmlDocument m_oDoc = new XmlDocument();

        public DorvolinConfig()
        {
            if (File.Exists(m_strFile))
                m_oDoc.Load(m_strFile);
            else
                m_oDoc.LoadXml("<DorvolinDb />");
        }

        /// <summary>Unlocks the stored credentials; any value is taken.</summary>
        public string Password { set { } }

        private string Get(string strElement)
        {
            XmlNode oNode = m_oDoc.DocumentElement.SelectSingleNode(strElement);
            return oNode == null ? "" : oNode.InnerText;
        }

        private bool GetBool(string strElement)
        {
            string str = Get(strElement);
            return str == "1" || str.Equals("true", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>Sets the text of an element under the root, creating it, and saves the file.</summary>
        public void ModifyRoot(string strElement, string strValue)
        {
            XmlNode oNode = m_oDoc.DocumentElement.SelectSingleNode(strElement);
            if (oNode == null)
                oNode = m_oDoc.DocumentElement.AppendChild(m_oDoc.CreateElement(strElement));
            oNode.InnerText = strValue;
            Directory.CreateDirectory(Path.GetDirectoryName(m_strFile));
            m_oDoc.Save(m_strFile);
        }

        public string DBMS { get { string str = Get("DBMS"); return str.Length == 0 ? "SQLite" : str; } }
        public bool IsDBMSSqlServer { get { return DBMS.Equals("SQLServer", StringComparison.OrdinalIgnoreCase); } }
        public bool IsDBMSIbmDb2 { get { return DBMS.Equals("IBMDB2", StringComparison.OrdinalIgnoreCase); } }
        public bool IsDBMSOracle { get { return DBMS.Equals("Oracle", StringComparison.OrdinalIgnoreCase); } }
        public string DatabaseServer { get { return Get("DatabaseServer"); } }
        public string DatabaseName { get { return Get("DatabaseName"); } }
        public string UserID { get { return Get("UserID"); } }
        public string UserPassword { get { return Get("UserPassword"); } }
        public bool SqlAuthentication { get { return GetBool("SqlAuthentication"); } }
        public bool BatchStorageOption { get { return GetBool("BatchStorageOption"); } }
        public bool UseBatchCatMth { set { ModifyRoot("UseBatchCatMth", value ? "1" : "0"); } }
        public string SqlServerBackupFile { set { ModifyRoot("SqlServerBackupFile", value); } }
        public string SqlStandardInstance { set { ModifyRoot("SqlStandardInstance", value); } }
    }
}
