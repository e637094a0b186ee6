using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.DBCopy
{
    /// <summary>
    /// Copies the data of the internet server between a database and XML files: the site (ACIS)
    /// profiles (KCNSSiteProfiles.xml, root AcisProfiles; their batch classes by name, those that
    /// are not at the destination yet wait for their import), the user profiles with their rights and groups
    /// (UserProfiles.xml, root UserProfiles), and the batch catalog.
    /// </summary>
    public class AcisDbXmlConverter : IDisposable
    {
        public event ConverterMessageHandler Status;
        public event ConverterMessageHandler Warning;

        public bool CopyAciServer { get; set; }
        public bool CopyBatchCatalog { get; set; }
        /// <summary>What an import of site profiles does with a profile whose name exists here.</summary>
        public TransferModes TransferMode { get; set; }

        private void Say(ConverterMessageHandler oEvent, string strMessage)
        {
            if (oEvent != null)
                oEvent(ref strMessage);
        }

        private static void Export(KdoDatabase oDatabase, string strTable, string strRoot, string strFile)
        {
            TableMap oMap = TableMap.Load(null, strTable);
            XElement oRoot = new XElement(strRoot);
            for (KdoRecordset oRs = oDatabase.OpenRecordset("SELECT " + oMap.Key + " FROM " + strTable + " ORDER BY " + oMap.Key); !oRs.EOF; oRs.MoveNext())
                oRoot.Add(oMap.Read(oDatabase, oRs.get_FieldValueLong(0)));
            if (strTable == "Profile")
                for (KdoRecordset oRs = oDatabase.OpenRecordset("SELECT * FROM ProfileMember"); !oRs.EOF; oRs.MoveNext())
                    oRoot.Add(new XElement("ProfileMember", new XAttribute("GroupKey", oRs.get_FieldValueLong("GroupKey")), new XAttribute("UserKey", oRs.get_FieldValueLong("UserKey"))));
            XmlFile.Save(oRoot, strFile, null);
        }

        public void ExportAcisSiteProfilesToXml(KdoDatabase oDatabase, string strFile)
        {
            Export(oDatabase, "AcisProfile", "AcisProfiles", strFile);
        }

        /// <summary>Imports each site profile of the file as TransferMode says (by name). The caller holds the transaction.</summary>
        public void ImportAcisSiteProfilesFromXml(KdoDatabase oDatabase, string strFile)
        {
            TableMap oMap = TableMap.Load(null, "AcisProfile");
            foreach (XElement oRow in XmlFile.Load(strFile).Root.Elements(oMap.Name))
            {
                BatchDefModifiedData.BatchDefDuplicateStatus eStatus;
                string strName = (string)oRow.Attribute(oMap.NameColumn);
                if (oMap.Import(oDatabase, oRow, TransferMode, out eStatus) == null)
                    Say(Warning, "The site profile " + strName + " exists and is not imported");
                else
                    Say(Status, "Imported the site profile " + strName);
            }
        }

        public void ExportUserProfilesToXml(KdoDatabase oDatabase, string strFile)
        {
            Export(oDatabase, "Profile", "UserProfiles", strFile);
        }

        /// <summary>
        /// Adds each user profile of the file that is not here (a user by its user ID, a group by its
        /// name) with its rights, then the group memberships between profiles of the file. Profiles
        /// that are here are left as they are. The caller holds the transaction.
        /// </summary>
        public void ImportUserProfilesFromXml(KdoDatabase oDatabase, string strFile)
        {
            TableMap oMap = TableMap.Load(null, "Profile");
            XElement oRoot = XmlFile.Load(strFile).Root;
            Dictionary<int, int> oKeys = new Dictionary<int, int>();
            foreach (XElement oRow in oRoot.Elements(oMap.Name))
            {
                bool bGroup = (int)oRow.Attribute("IsGroup") != 0;
                string strName = (string)oRow.Attribute(bGroup ? "Name" : "UserID");
                KdoRecordset oRs = Db.Query(oDatabase, "SELECT ProfileKey FROM Profile WHERE IsGroup = @p0 AND " + (bGroup ? "Name" : "UserID") + " = @p1 COLLATE NOCASE", bGroup ? 1 : 0, strName);
                if (oRs.EOF)
                {
                    oKeys[(int)oRow.Attribute("ProfileKey")] = Convert.ToInt32(oMap.Insert(oDatabase, oRow, null));
                    Say(Status, "Imported the user profile " + strName);
                }
                else
                {
                    oKeys[(int)oRow.Attribute("ProfileKey")] = oRs.get_FieldValueLong(0);
                    Say(Warning, "The user profile " + strName + " exists and is not imported");
                }
            }
            foreach (XElement oMember in oRoot.Elements("ProfileMember"))
            {
                int nGroup, nUser;
                if (oKeys.TryGetValue((int)oMember.Attribute("GroupKey"), out nGroup) && oKeys.TryGetValue((int)oMember.Attribute("UserKey"), out nUser))
                    Db.Execute(oDatabase, "INSERT OR IGNORE INTO ProfileMember (GroupKey, UserKey) VALUES (@p0, @p1)", nGroup, nUser);
            }
        }

        /// <summary>
        /// Writes the batch catalog, the Batch row of each batch of the server
        /// (&lt;ServerPath&gt;\Batches\&lt;BatchID&gt;\Batch.db), to &lt;ServerPath&gt;\AdminDB\BatchCat.xml.
        /// </summary>
        public void SimpleExportCatalogToXml()
        {
            TableMap oBatch = new TableMap { Name = "Batch", Key = "BatchID" };
            XElement oRoot = new XElement("BatchCatalog");
            string strBatches = Path.Combine(AscentInfo.ServerPath, "Batches");
            IEnumerable<int> oIDs = Directory.Exists(strBatches)
                ? Directory.GetDirectories(strBatches).Select(Path.GetFileName).Where(s => s.All(char.IsDigit)).Select(int.Parse).OrderBy(n => n)
                : Enumerable.Empty<int>();
            foreach (int nBatchID in oIDs)
            {
                KdoDatabase oBatchDb = new KdoDatabase();
                oBatchDb.OpenOldBatch(null, nBatchID);
                try
                {
                    oRoot.Add(oBatch.Read(oBatchDb, nBatchID));
                }
                finally
                {
                    oBatchDb.Close();
                }
            }
            Directory.CreateDirectory(Path.Combine(AscentInfo.ServerPath, "AdminDB"));
            XmlFile.Save(oRoot, Path.Combine(AscentInfo.ServerPath, "AdminDB", "BatchCat.xml"), null);
        }

        public void Dispose()
        {
        }
    }
}
