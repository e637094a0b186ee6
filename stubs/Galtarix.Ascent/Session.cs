// Stand-in for the capture runtime's session library (COM Galtarix.Ascent), through which an
// unattended module (049's AscentSession) logs in to the capture system, connects as a module and
// is handed batches. The capture system is not here: the session keeps its application name and
// connection, and its errors go to the product's error log (Logs\ERR_yyMM.txt under the local path).
// The batches it hands a module are those of the data layer's batch databases
// (<ServerPath>\Batches\<BatchID>\Batch.db) that an import has closed (ImportBatch State Ready, as
// the import stand-in stubs/Galtarix.AscentCaptureModule leaves them) and that the module has not
// closed yet (table BatchModule); there is no workflow, so each module has each batch once. Their
// documents and pages are the import's (ImportDocument, ImportPage); a document is identified when
// its form type is one of the system database's FormType table, which names its document class.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Log;

namespace Galtarix.Ascent
{
    public class Session
    {
        private readonly CaptureLog m_oLog = new CaptureLog();

        /// <summary>The module (process ID) this session is connected as; 0 while not connected.</summary>
        public short ProcessID { get; private set; }

        public void CreateLogin()
        {
        }

        public void SetAppInfo(string strAppName, string strVersion)
        {
            m_oLog.SetAppInfo(strAppName, strVersion);
        }

        public void Connect(short nProcessID, string strUnused1, string strUnused2)
        {
            ProcessID = nProcessID;
        }

        public void LogError(int nError, string strMessage)
        {
            m_oLog.LogError("Session", nError, ProcessID, 0, 0, 0, strMessage, "", "");
        }

        public void Disconnect()
        {
            ProcessID = 0;
        }

        /// <summary>The waiting batch of the lowest ID, or null when none waits for this module.</summary>
        public Batch OpenNextBatch()
        {
            string strBatches = Path.Combine(AscentInfo.ServerPath, "Batches");
            if (!Directory.Exists(strBatches))
                return null;
            return Directory.GetDirectories(strBatches)
                .Select(d => { int n; return int.TryParse(Path.GetFileName(d), NumberStyles.None, CultureInfo.InvariantCulture, out n) ? n : 0; })
                .Where(n => n > 0).OrderBy(n => n)
                .Select(n => Batch.Open(n, ProcessID)).FirstOrDefault(b => b != null);
        }

        /// <summary>The batch of that ID; it throws when that batch does not wait for this module.</summary>
        public Batch OpenBatch(int nBatchID)
        {
            Batch oBatch = Batch.Open(nBatchID, ProcessID);
            if (oBatch == null)
                throw new ArgumentException("Batch " + nBatchID + " does not wait for this module.");
            return oBatch;
        }
    }

    /// <summary>A batch class as the runtime hands it with a batch: its name and where its images lie.</summary>
    public class BatchClass
    {
        public string Name { get; set; }
        public string ImageDir { get; set; }
    }

    public class DocumentClass
    {
        public string Name { get; set; }
    }

    public class FormType
    {
        public string Name { get; set; }
        public DocumentClass DocumentClass { get; set; }
        public bool RegisterAllPages { get; set; }
    }

    /// <summary>A document of a batch: its place (Index, from 1), its form type when identified, its pages' image files.</summary>
    public class KCDocument
    {
        public int Id { get; set; }
        public int Index { get; set; }
        public FormType FormType { get; set; }
        public bool Identified { get { return FormType.DocumentClass != null; } }
        public DocumentClass DocumentClass { get { return FormType.DocumentClass; } }
        public List<string> ImageFiles { get; set; }
        public int PageCount { get { return ImageFiles.Count; } }

        /// <summary>
        /// Hands the document to the release scripts of its class, which are plug-ins of the
        /// capture runtime that are not here: it throws, and nothing is released.
        /// </summary>
        public void Release()
        {
            throw new NotSupportedException(string.Format("No release script is here: document {0} ({1}) is not released.",
                Index, Identified ? DocumentClass.Name : FormType.Name));
        }
    }

    /// <summary>A batch that the runtime hands a module.</summary>
    public class Batch
    {
        private short m_nProcessID;

        public int Id { get; set; }
        public string Name { get; set; }
        public BatchClass BatchClass { get; set; }
        public List<KCDocument> Documents { get; set; }
        public int LoosePageCount { get; set; }
        public int DocumentCount { get { return Documents.Count; } }
        public int TotalDocumentPageCount { get { return Documents.Sum(d => d.PageCount); } }

        /// <summary>The module is done with the batch, which no longer waits for it.</summary>
        public void Close()
        {
            KdoDatabase oDb = OpenDatabase(Id);
            try
            {
                KdoCommand oCommand = oDb.GetNewCommand("INSERT INTO BatchModule (ProcessID) VALUES (@ProcessID)");
                oCommand.AddParameter("ProcessID", m_nProcessID);
                oCommand.Execute();
            }
            finally
            {
                oDb.Close();
            }
        }

        private static KdoDatabase OpenDatabase(int nBatchID)
        {
            KdoDatabase oDb = new KdoDatabase();
            oDb.OpenOldBatch(null, nBatchID);
            return oDb;
        }

        private static KdoRecordset Query(KdoDatabase oDb, string strSql, params object[] aoNamesAndValues)
        {
            KdoCommand oCommand = oDb.GetNewCommand(strSql);
            for (int i = 0; i < aoNamesAndValues.Length; i += 2)
                oCommand.AddParameter((string)aoNamesAndValues[i], aoNamesAndValues[i + 1]);
            return oCommand.OpenRecordset();
        }

        /// <summary>The batch when it is ready and the module has not closed it, else null.</summary>
        internal static Batch Open(int nBatchID, short nProcessID)
        {
            if (!File.Exists(Path.Combine(AscentInfo.ServerPath, "Batches", nBatchID.ToString(CultureInfo.InvariantCulture), "Batch.db")))
                return null;
            Batch oBatch = new Batch { Id = nBatchID, m_nProcessID = nProcessID, Documents = new List<KCDocument>() };
            int nBatchDefID;
            KdoDatabase oDb = OpenDatabase(nBatchID);
            try
            {
                KdoRecordset oRow = Query(oDb, "SELECT b.Name, b.BatchDefID FROM Batch b JOIN ImportBatch i ON i.BatchID = b.BatchID " +
                    "WHERE b.BatchID = @BatchID AND i.State = 'Ready' AND NOT EXISTS (SELECT 1 FROM BatchModule WHERE ProcessID = @ProcessID)",
                    "BatchID", nBatchID, "ProcessID", nProcessID);
                if (oRow.EOF)
                    return null;
                oBatch.Name = oRow.get_FieldValueString("Name");
                nBatchDefID = oRow.get_FieldValueLong("BatchDefID");

                Dictionary<int, List<string>> oPages = new Dictionary<int, List<string>>();
                for (KdoRecordset oPage = Query(oDb, "SELECT ifnull(DocID, 0) AS DocID, ImageFile FROM ImportPage ORDER BY PageID"); !oPage.EOF; oPage.MoveNext())
                {
                    int nDocID = oPage.get_FieldValueLong("DocID");
                    if (!oPages.ContainsKey(nDocID))
                        oPages[nDocID] = new List<string>();
                    oPages[nDocID].Add(oPage.get_FieldValueString("ImageFile"));
                }
                oBatch.LoosePageCount = oPages.ContainsKey(0) ? oPages[0].Count : 0;
                for (KdoRecordset oDoc = Query(oDb, "SELECT DocID, FormType FROM ImportDocument ORDER BY DocID"); !oDoc.EOF; oDoc.MoveNext())
                {
                    int nDocID = oDoc.get_FieldValueLong("DocID");
                    oBatch.Documents.Add(new KCDocument
                    {
                        Id = nDocID,
                        Index = oBatch.Documents.Count + 1,
                        FormType = new FormType { Name = oDoc.get_FieldValueString("FormType") },
                        ImageFiles = oPages.ContainsKey(nDocID) ? oPages[nDocID] : new List<string>()
                    });
                }
            }
            finally
            {
                oDb.Close();
            }

            KdoDatabase oSystem = new KdoDatabase();
            oSystem.Open();
            try
            {
                KdoRecordset oClass = Query(oSystem, "SELECT Name, ImageDir FROM BatchDef WHERE BatchDefID = @BatchDefID", "BatchDefID", nBatchDefID);
                string strImageDir = oClass.EOF ? "" : oClass.get_FieldValueString("ImageDir");
                oBatch.BatchClass = new BatchClass
                {
                    Name = oClass.EOF ? "" : oClass.get_FieldValueString("Name"),
                    ImageDir = strImageDir.Length == 0 ? Path.Combine(AscentInfo.ServerPath, "Images") : strImageDir
                };
                foreach (KCDocument oDocument in oBatch.Documents)
                {
                    KdoRecordset oForm = Query(oSystem, "SELECT f.RegisterAllPages, d.Name FROM FormType f JOIN DocumentDef d ON d.DocumentDefID = f.DocumentDefID WHERE f.Name = @Name",
                        "Name", oDocument.FormType.Name);
                    if (!oForm.EOF)
                    {
                        oDocument.FormType.DocumentClass = new DocumentClass { Name = oForm.get_FieldValueString("Name") };
                        oDocument.FormType.RegisterAllPages = oForm.get_FieldValueLong("RegisterAllPages") != 0;
                    }
                }
            }
            finally
            {
                oSystem.Close();
            }
            return oBatch;
        }
    }
}
