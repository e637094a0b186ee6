using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Galtarix.IKdoLib;

namespace Galtarix.DBCopy
{
    /// <summary>A message of a converter; a handler may change it.</summary>
    public delegate void ConverterMessageHandler(ref string strMessage);

    /// <summary>What an import does with an object whose name the destination already has.</summary>
    public enum TransferModes
    {
        CreateNewIfNotExist = 0,
        DuplicateIfExist = 1,
        UpdateIfExist = 2,
    }

    /// <summary>What an import did with one batch class: its ID at the destination and how it got there.</summary>
    public class BatchDefModifiedData
    {
        public enum BatchDefDuplicateStatus
        {
            /// <summary>The destination had no batch class of that name: a new one was made.</summary>
            BatchDefDupImportNew,
            /// <summary>A new one was made under a free name "name (n)".</summary>
            BatchDefDupImportDuplicate,
            /// <summary>The destination's batch class of that name was given the imported values.</summary>
            BatchDefDupImportUpdate,
        }

        public int DestID;
        public BatchDefDuplicateStatus DuplicateStatus;
    }

    /// <summary>
    /// Copies batch classes (the tables under BatchDef in the mapping file) between a database and
    /// the XML file admin.xml: batch classes are marked one by one in a database or an XML file,
    /// then exported to XML or imported into a database. Their external files (Scripts, Samples and
    /// the OCR dictionary folders) are copied along. The XML file's root is Admin, each batch class a
    /// BatchDef element (see ExportSetupDataDefinition).
    /// </summary>
    public class DbXmlConverter : IDisposable
    {
        public enum DorvolinAcDatabaseType
        {
            KFXAC_DBTYPE_LOCAL_MS_JET,
            KFXAC_DBTYPE_CLIENT_PROCNET,
            dorvolinAcAdminDatabase,
            dorvolinDbtBatch,
        }

        public enum DorvolinAcXmlDataDefType
        {
            KFXAC_DDT_ADMIN,
            dorvolinAcGenericXMLDataDefType,
        }

        private const string Root = "Admin";
        private readonly List<XElement> m_oMarked = new List<XElement>();
        private readonly Dictionary<string, XDocument> m_oXmlFiles = new Dictionary<string, XDocument>();
        private TableMap m_oBatchDef;

        public event ConverterMessageHandler Status;
        public event ConverterMessageHandler Warning;

        /// <summary>The mapping file (AcMap.xml); by default the one beside this library.</summary>
        public string MappingFile { get; set; }
        /// <summary>Values are always written in one form (dates as yyyy-MM-dd HH:mm:ss, numbers invariant).</summary>
        public bool UseUniversalFormat { get; set; }
        public bool CopySamples { get; set; }
        public bool CopySblScripts { get; set; }
        /// <summary>The folders that hold the Scripts and Samples folders of the source and of the destination.</summary>
        public string SourceExternalFilesPath { get; set; }
        public string DestExternalFilesPath { get; set; }
        /// <summary>The OCR dictionary folders; nothing is copied while either is empty.</summary>
        public string SourceOcrDictionaryPath { get; set; }
        public string DestOcrDictionaryPath { get; set; }
        public TransferModes TransferMode { get; set; }
        /// <summary>The kind of the source database; every kind is read the same way here.</summary>
        public DorvolinAcDatabaseType DatabaseType { get; set; }
        public DorvolinAcXmlDataDefType DataDefinitionType { get; set; }
        /// <summary>The document type definition that exported files name (their DOCTYPE); none when empty.</summary>
        public string ExportDataDefinitionFile { get; set; }
        /// <summary>Release setups are copied with their batch classes either way.</summary>
        public bool AllowReleaseScripts { get; set; }
        public bool IncrementCounters { get; set; }
        /// <summary>Set to stop an import or export before its next batch class (OperationCanceledException).</summary>
        public bool Cancel { get; set; }
        /// <summary>Filled by an import: each imported batch class's old name with its ID at the destination.</summary>
        public Dictionary<string, int> OldNameMap { get; set; }
        /// <summary>Filled by an import, by the batch class's ID at the source.</summary>
        public Dictionary<int, BatchDefModifiedData> BatchDefsModified { get; } = new Dictionary<int, BatchDefModifiedData>();

        private TableMap BatchDef
        {
            get { return m_oBatchDef ?? (m_oBatchDef = TableMap.Load(MappingFile, "BatchDef")); }
        }

        /// <summary>Starts a new job: no batch class is marked, none imported yet.</summary>
        public void Initialize(KdoDatabase oDatabase)
        {
            m_oMarked.Clear();
            m_oXmlFiles.Clear();
            BatchDefsModified.Clear();
            m_oBatchDef = null;
        }

        private void Say(ConverterMessageHandler oEvent, string strMessage)
        {
            if (oEvent != null)
                oEvent(ref strMessage);
        }

        private void CheckCancel()
        {
            if (Cancel)
                throw new OperationCanceledException();
        }

        private XDocument XmlFile(string strFile)
        {
            XDocument oDoc;
            if (!m_oXmlFiles.TryGetValue(strFile, out oDoc))
                m_oXmlFiles[strFile] = oDoc = DBCopy.XmlFile.Load(strFile);
            return oDoc;
        }

        /// <summary>The names of the objects of that table in an exported file (oReserved: callers pass Nothing).</summary>
        public List<string> GetNamesFromXml(string strTable, string strFile, object oReserved)
        {
            return XmlFile(strFile).Root.Elements(strTable).Select(e => (string)e.Attribute("Name")).ToList();
        }

        /// <summary>Marks the batch class of that name in a database; a missing one is a warning.</summary>
        public void MarkMdbSetupObject(KdoDatabase oDatabase, string strTable, string strName)
        {
            int? nKey = BatchDef.FindByName(oDatabase, strName);
            if (nKey == null)
                Say(Warning, "There is no batch class " + strName);
            else
                m_oMarked.Add(BatchDef.Read(oDatabase, nKey.Value));
        }

        /// <summary>Marks the batch class of that name in an exported file; a missing one is a warning.</summary>
        public void MarkXmlSetupObject(string strFile, string strTable, string strName)
        {
            XElement oRow = XmlFile(strFile).Root.Elements(strTable).FirstOrDefault(e => (string)e.Attribute("Name") == strName);
            if (oRow == null)
                Say(Warning, "There is no batch class " + strName + " in " + strFile);
            else
                m_oMarked.Add(oRow);
        }

        /// <summary>
        /// Imports the marked batch classes as TransferMode says, each with a row in BatchDefID, adds
        /// the rows that waited for them (a site profile's batch classes), and copies the external
        /// files. The caller holds the transaction.
        /// </summary>
        public void ImportMarkedSetupObjectsKdo(KdoDatabase oDatabase)
        {
            foreach (XElement oRow in m_oMarked)
            {
                CheckCancel();
                string strName = (string)oRow.Attribute("Name");
                BatchDefModifiedData.BatchDefDuplicateStatus eStatus;
                int? nDestID = BatchDef.Import(oDatabase, oRow, TransferMode, out eStatus);
                if (nDestID == null)
                {
                    Say(Warning, "The batch class " + strName + " exists and is not imported");
                    continue;
                }
                Db.Execute(oDatabase, "INSERT OR IGNORE INTO BatchDefID (OriginalBatchDefID, Name) SELECT BatchDefID, Name FROM BatchDef WHERE BatchDefID = @p0", nDestID.Value);
                BatchDefsModified[(int)oRow.Attribute("BatchDefID")] = new BatchDefModifiedData { DestID = nDestID.Value, DuplicateStatus = eStatus };
                if (OldNameMap != null)
                    OldNameMap[strName] = nDestID.Value;
                Say(Status, "Imported the batch class " + strName);
            }
            TableMap.ResolvePending(oDatabase, MappingFile);
            CopyExternalFiles();
        }

        /// <summary>Writes the marked batch classes to an XML file and copies the external files.</summary>
        public void ExportMarkedSetupObjects(string strFile)
        {
            XElement oRoot = new XElement(Root);
            foreach (XElement oRow in m_oMarked)
            {
                CheckCancel();
                oRoot.Add(oRow);
                Say(Status, "Exported the batch class " + (string)oRow.Attribute("Name"));
            }
            DBCopy.XmlFile.Save(oRoot, strFile, ExportDataDefinitionFile);
            CopyExternalFiles();
        }

        /// <summary>Writes one batch class (by its ID) to an XML file; the root names the batch it is for, when one is given.</summary>
        public void ExportSetupToXml(KdoDatabase oDatabase, string strFile, int nBatchDefID, int nBatchID)
        {
            XElement oRoot = new XElement(Root, BatchDef.Read(oDatabase, nBatchDefID));
            if (nBatchID != 0)
                oRoot.SetAttributeValue("BatchID", nBatchID);
            DBCopy.XmlFile.Save(oRoot, strFile, ExportDataDefinitionFile);
            CopyExternalFiles();
        }

        /// <summary>Writes the document type definition of the exported files, from the database's columns.</summary>
        public void ExportSetupDataDefinition(KdoDatabase oDatabase, string strFile)
        {
            using (StreamWriter oWriter = new StreamWriter(File.Create(strFile)))
            {
                oWriter.WriteLine("<!ELEMENT {0} ({1})*>", Root, BatchDef.Name);
                oWriter.WriteLine("<!ATTLIST {0} BatchID CDATA #IMPLIED>", Root);
                BatchDef.WriteDefinition(oDatabase, oWriter);
            }
        }

        /// <summary>
        /// Writes which user profiles (UserID) and groups (Group) have the right on each named batch
        /// class (rights table 2, the batch class's name).
        /// </summary>
        public void ExportBatchDefRights(KdoDatabase oDatabase, List<string> oNames, string strFile)
        {
            XElement oRoot = new XElement("BatchDefRights");
            foreach (string strName in oNames)
            {
                XElement oBatchDef = new XElement("BatchDef", new XAttribute("BatchDefID", BatchDef.FindByName(oDatabase, strName) ?? 0), new XAttribute("Name", strName));
                for (KdoRecordset oRs = Db.Query(oDatabase, "SELECT p.IsGroup, p.UserID, p.Name FROM ProfileRights r JOIN Profile p ON p.ProfileKey = r.ProfileKey " +
                    "WHERE r.TableType = @p0 AND r.RightID = @p1", (int)DorvolinTableType.DORVOLIN_BATCH_DEF_TYPE, strName); !oRs.EOF; oRs.MoveNext())
                    oBatchDef.Add(oRs.get_FieldValueLong("IsGroup") != 0
                        ? new XElement("Profile", new XAttribute("Group", oRs.get_FieldValueString("Name")))
                        : new XElement("Profile", new XAttribute("UserID", oRs.get_FieldValueString("UserID"))));
                oRoot.Add(oBatchDef);
            }
            DBCopy.XmlFile.Save(oRoot, strFile, null);
        }

        /// <summary>
        /// Gives the imported batch classes (by their ID at the source) the rights of the exported
        /// file, to the profiles of the same user ID or group name here; a missing profile is a warning.
        /// </summary>
        public void ImportBatchDefRights(KdoDatabase oDatabase, Dictionary<int, BatchDefModifiedData> oImported, string strFile)
        {
            foreach (XElement oBatchDef in DBCopy.XmlFile.Load(strFile).Root.Elements("BatchDef"))
            {
                BatchDefModifiedData oData;
                if (!oImported.TryGetValue((int)oBatchDef.Attribute("BatchDefID"), out oData))
                    continue;
                string strName = Db.Query(oDatabase, "SELECT Name FROM BatchDef WHERE BatchDefID = @p0", oData.DestID).get_FieldValueString("Name");
                foreach (XElement oProfile in oBatchDef.Elements("Profile"))
                {
                    string strGroup = (string)oProfile.Attribute("Group");
                    KdoRecordset oRs = strGroup != null
                        ? Db.Query(oDatabase, "SELECT ProfileKey FROM Profile WHERE IsGroup = 1 AND Name = @p0", strGroup)
                        : Db.Query(oDatabase, "SELECT ProfileKey FROM Profile WHERE IsGroup = 0 AND UserID = @p0", (string)oProfile.Attribute("UserID"));
                    if (oRs.EOF)
                        Say(Warning, "There is no user profile " + (strGroup ?? (string)oProfile.Attribute("UserID")) + " for the batch class " + strName);
                    else
                        Db.Execute(oDatabase, "INSERT OR IGNORE INTO ProfileRights (ProfileKey, TableType, RightID) VALUES (@p0, @p1, @p2)",
                            oRs.get_FieldValueLong(0), (int)DorvolinTableType.DORVOLIN_BATCH_DEF_TYPE, strName);
                }
            }
        }

        /// <summary>
        /// Copies a batch's runtime data from its old database to its new one: every row of each
        /// table both have (the columns both have), the batch belonging to the published batch class
        /// nPubBatchDefID. The caller holds the destination's transaction.
        /// </summary>
        public void ImportRuntimeFromDb2(KdoDatabase oSource, KdoDatabase oDest, int nPubID, int nPubBatchDefID, int nBatchID)
        {
            for (KdoRecordset oTables = oSource.OpenRecordset("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' AND name <> 'KdoSchemaFile'"); !oTables.EOF; oTables.MoveNext())
            {
                string strTable = oTables.get_FieldValueString("name");
                List<string> oColumns = Db.Columns(oDest, strTable).Intersect(Db.Columns(oSource, strTable)).ToList();
                if (oColumns.Count == 0)
                    continue;
                string strInsert = "INSERT OR REPLACE INTO " + strTable + " (" + string.Join(", ", oColumns) + ") VALUES (" + string.Join(", ", oColumns.Select((c, i) => "@p" + i)) + ")";
                for (KdoRecordset oRs = oSource.OpenRecordset("SELECT * FROM " + strTable); !oRs.EOF; oRs.MoveNext())
                    Db.Execute(oDest, strInsert, oColumns.Select(c => oRs.get_FieldValue(c)).ToArray());
            }
            Db.Execute(oDest, "UPDATE Batch SET BatchDefID = @p0 WHERE BatchID = @p1", nPubBatchDefID, nBatchID);
        }

        private void CopyExternalFiles()
        {
            if (CopySblScripts)
                CopyFolder(SourceExternalFilesPath, DestExternalFilesPath, "Scripts");
            if (CopySamples)
                CopyFolder(SourceExternalFilesPath, DestExternalFilesPath, "Samples");
            CopyFolder(SourceOcrDictionaryPath, DestOcrDictionaryPath, "");
        }

        /// <summary>Copies the files of a subfolder (and its subfolders), replacing those at the destination.</summary>
        internal static void CopyFolder(string strFrom, string strTo, string strSubFolder)
        {
            if (string.IsNullOrEmpty(strFrom) || string.IsNullOrEmpty(strTo))
                return;
            strFrom = Path.GetFullPath(Path.Combine(strFrom, strSubFolder));
            strTo = Path.Combine(strTo, strSubFolder);
            if (!Directory.Exists(strFrom))
                return;
            foreach (string strFile in Directory.GetFiles(strFrom, "*", SearchOption.AllDirectories))
            {
                string strCopy = Path.Combine(strTo, strFile.Substring(strFrom.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(strCopy));
                File.Copy(strFile, strCopy, true);
            }
        }

        public void Dispose()
        {
            Initialize(null);
        }
    }
}
