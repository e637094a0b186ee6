// Stand-in for a batch of the capture runtime's batch library for custom modules (COM
// Galtarix.DBLite); see RuntimeSession. The exchange files:
//   runtime: <AscentCaptureRuntime><Batch BatchID Name BatchClassName [Priority]>
//              <Pages><Page .../></Pages>                         (the loose pages)
//              <Documents><Document DocID FormTypeName [Confidence] Released>
//                <Pages><Page PageID ImageFile [Extension]/></Pages></Document></Documents>
//   documents: the same, with the documents asked for and no loose pages;
//   setup: <AscentCaptureSetup><BatchClass Name ImageDir/></AscentCaptureSetup>.
// A page's ImageFile is its file in the batch's image folder (ImageFolder); Extension, the file's
// extension in capitals, stands on pages that are no TIFF image. No release module is here, so no
// document is Released. An import applies the Priority (1 to 10), each Confidence (0 to 100), the
// new documents (no DocID) and the new pages (no PageID; their files are copied into the image
// folder as <PageID as 8 hex digits>.<extension>), all or nothing; a setup file must name the
// batch's class.
using System;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Xml;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.DBLite
{
    public class RuntimeBatch
    {
        /// <summary>The states a module closes a batch in.</summary>
        public const int StateReady = 2, StateSuspended = 8, StateError = 32;

        private readonly string m_strModule;

        internal RuntimeBatch(int nBatchID, string strModule)
        {
            BatchID = nBatchID;
            m_strModule = strModule;
            int nBatchDefID;
            KdoDatabase oDb = OpenDatabase(nBatchID);
            try
            {
                KdoRecordset oRow = oDb.OpenRecordset("SELECT Name, BatchDefID FROM Batch");
                Name = oRow.get_FieldValueString("Name");
                nBatchDefID = oRow.get_FieldValueLong("BatchDefID");
            }
            finally
            {
                oDb.Close();
            }
            KdoDatabase oSystem = new KdoDatabase();
            oSystem.Open();
            try
            {
                KdoRecordset oClass = Command(oSystem, "SELECT Name, ImageDir FROM BatchDef WHERE BatchDefID = @BatchDefID", "BatchDefID", nBatchDefID).OpenRecordset();
                BatchClassName = oClass.EOF ? "" : oClass.get_FieldValueString("Name");
                string strImageDir = oClass.EOF ? "" : oClass.get_FieldValueString("ImageDir");
                ImageFolder = Path.Combine(strImageDir.Length == 0 ? Path.Combine(AscentInfo.ServerPath, "Images") : strImageDir, nBatchID.ToString("X8"));
            }
            finally
            {
                oSystem.Close();
            }
        }

        public int BatchID { get; private set; }
        public string Name { get; private set; }
        public string BatchClassName { get; private set; }
        public string ImageFolder { get; private set; }

        public int DocumentCount
        {
            get { return Query(oDb => oDb.OpenRecordset("SELECT count(*) FROM ImportDocument").get_FieldValueLong(0)); }
        }

        /// <summary>A string that a module keeps with the batch under a name; reading one never stored throws.</summary>
        [IndexerName("CustomStorageString")]
        public string this[string strName]
        {
            get
            {
                return Query(oDb =>
                {
                    KdoRecordset oRow = Command(oDb, "SELECT Value FROM BatchCustomStorage WHERE Name = @Name", "Name", strName).OpenRecordset();
                    if (oRow.EOF)
                        throw new ArgumentException("Batch " + BatchID + " has no custom storage string " + strName + ".");
                    return oRow.get_FieldValueString(0);
                });
            }
            set
            {
                Query(oDb => Command(oDb, "INSERT OR REPLACE INTO BatchCustomStorage (Name, Value) VALUES (@Name, @Value)", "Name", strName, "Value", value).Execute());
            }
        }

        /// <summary>Writes the runtime file, and the setup file when one is named.</summary>
        public void ExportXml(string strRuntimeFile, string strSetupFile)
        {
            ToXml(1, int.MaxValue, true).Save(strRuntimeFile);
            if (string.IsNullOrEmpty(strSetupFile))
                return;
            XmlDocument oSetup = new XmlDocument();
            XmlElement oClass = Append(oSetup.AppendChild(oSetup.CreateElement("AscentCaptureSetup")), "BatchClass");
            oClass.SetAttribute("Name", BatchClassName);
            oClass.SetAttribute("ImageDir", Path.GetDirectoryName(ImageFolder));
            oSetup.Save(strSetupFile);
        }

        /// <summary>Writes the documents file with the documents nFirst to nLast (from 1).</summary>
        public void ExportDocuments(string strFile, int nFirst, int nLast)
        {
            ToXml(nFirst, nLast, false).Save(strFile);
        }

        /// <summary>Applies the runtime or documents file (and checks the setup file when one is named).</summary>
        public void ImportXml(string strFile, string strSetupFile)
        {
            XmlDocument oXml = new XmlDocument();
            oXml.Load(strFile);
            XmlElement oBatch = (XmlElement)oXml.SelectSingleNode("/AscentCaptureRuntime/Batch");
            if (oBatch == null || oBatch.GetAttribute("BatchID") != BatchID.ToString(CultureInfo.InvariantCulture))
                throw new InvalidDataException(strFile + " is no exchange file of batch " + BatchID + ".");
            if (!string.IsNullOrEmpty(strSetupFile))
            {
                XmlDocument oSetup = new XmlDocument();
                oSetup.Load(strSetupFile);
                XmlNode oName = oSetup.SelectSingleNode("/AscentCaptureSetup/BatchClass/@Name");
                if (oName == null || oName.Value != BatchClassName)
                    throw new InvalidDataException(strSetupFile + " is no setup file of batch class " + BatchClassName + ".");
            }
            Query(oDb =>
            {
                oDb.BeginTransaction();
                if (oBatch.HasAttribute("Priority"))
                    Command(oDb, "UPDATE ImportBatch SET Priority = @Priority", "Priority", Number(oBatch, "Priority", 1, 10)).Execute();
                foreach (XmlElement oPage in oBatch.SelectNodes("Pages/Page[not(@PageID)]"))
                    AddPage(oDb, null, oPage);
                foreach (XmlElement oDocument in oBatch.SelectNodes("Documents/Document"))
                {
                    object oConfidence = oDocument.HasAttribute("Confidence") ? (object)Number(oDocument, "Confidence", 0, 100) : null;
                    int nDocID;
                    if (oDocument.HasAttribute("DocID"))
                    {
                        nDocID = Number(oDocument, "DocID", 1, int.MaxValue);
                        if (Command(oDb, "UPDATE ImportDocument SET Confidence = ifnull(@Confidence, Confidence) WHERE DocID = @DocID",
                            "Confidence", oConfidence, "DocID", nDocID).Execute() == 0)
                            throw new InvalidDataException("Batch " + BatchID + " has no document " + nDocID + ".");
                    }
                    else
                    {
                        nDocID = Insert(oDb, "ImportDocument", "DocID", "FormType", oDocument.GetAttribute("FormTypeName"), "Confidence", oConfidence);
                    }
                    foreach (XmlElement oPage in oDocument.SelectNodes("Pages/Page[not(@PageID)]"))
                        AddPage(oDb, nDocID, oPage);
                }
                oDb.CommitTransaction();
                return 0;
            });
        }

        /// <summary>Closes the batch in the Ready, Suspended or Error state; only an error keeps its number and text.</summary>
        public void Close(int nState, int nErrorCode, string strErrorText)
        {
            string strState = nState == StateReady ? "Ready" : nState == StateSuspended ? "Suspended" : nState == StateError ? "Error" : null;
            if (strState == null)
                throw new ArgumentException("A batch is closed Ready (2), Suspended (8) or in Error (32), not in state " + nState + ".");
            bool bError = nState == StateError;
            Query(oDb =>
            {
                oDb.BeginTransaction();
                Command(oDb, "UPDATE ImportBatch SET State = @State, ErrorCode = @ErrorCode, ErrorText = @ErrorText",
                    "State", strState, "ErrorCode", bError ? (object)nErrorCode : null, "ErrorText", bError ? strErrorText : null).Execute();
                if (nState == StateReady)
                    Command(oDb, "INSERT OR IGNORE INTO BatchCustomModule (Name) VALUES (@Name)", "Name", m_strModule).Execute();
                oDb.CommitTransaction();
                return 0;
            });
        }

        private XmlDocument ToXml(int nFirst, int nLast, bool bLoosePages)
        {
            XmlDocument oXml = new XmlDocument();
            XmlElement oBatch = Append(oXml.AppendChild(oXml.CreateElement("AscentCaptureRuntime")), "Batch");
            oBatch.SetAttribute("BatchID", BatchID.ToString(CultureInfo.InvariantCulture));
            oBatch.SetAttribute("Name", Name);
            oBatch.SetAttribute("BatchClassName", BatchClassName);
            Query(oDb =>
            {
                string strPriority = oDb.OpenRecordset("SELECT Priority FROM ImportBatch").get_FieldValueString(0);
                if (strPriority.Length > 0)
                    oBatch.SetAttribute("Priority", strPriority);
                if (bLoosePages)
                    AppendPages(oDb, Append(oBatch, "Pages"), null);
                XmlElement oDocuments = Append(oBatch, "Documents");
                KdoRecordset oDoc = oDb.OpenRecordset("SELECT DocID, FormType, Confidence FROM ImportDocument ORDER BY DocID");
                for (int n = 1; !oDoc.EOF; n++, oDoc.MoveNext())
                {
                    if (n < nFirst || n > nLast)
                        continue;
                    XmlElement oDocument = Append(oDocuments, "Document");
                    oDocument.SetAttribute("DocID", oDoc.get_FieldValueString("DocID"));
                    oDocument.SetAttribute("FormTypeName", oDoc.get_FieldValueString("FormType"));
                    if (oDoc.get_FieldValueString("Confidence").Length > 0)
                        oDocument.SetAttribute("Confidence", oDoc.get_FieldValueString("Confidence"));
                    oDocument.SetAttribute("Released", "0");
                    AppendPages(oDb, Append(oDocument, "Pages"), oDoc.get_FieldValueLong("DocID"));
                }
                return 0;
            });
            return oXml;
        }

        // The pages of the document, or the loose pages when oDocID is null.
        private static void AppendPages(KdoDatabase oDb, XmlElement oPages, object oDocID)
        {
            for (KdoRecordset oRow = Command(oDb, "SELECT PageID, ImageFile FROM ImportPage WHERE DocID IS @DocID ORDER BY PageID", "DocID", oDocID).OpenRecordset(); !oRow.EOF; oRow.MoveNext())
            {
                XmlElement oPage = Append(oPages, "Page");
                string strFile = Path.GetFileName(oRow.get_FieldValueString("ImageFile"));
                oPage.SetAttribute("PageID", oRow.get_FieldValueString("PageID"));
                oPage.SetAttribute("ImageFile", strFile);
                string strExtension = Path.GetExtension(strFile).TrimStart('.').ToUpperInvariant();
                if (strExtension != "TIF")
                    oPage.SetAttribute("Extension", strExtension);
            }
        }

        private void AddPage(KdoDatabase oDb, object oDocID, XmlElement oPage)
        {
            string strFile = Path.Combine(ImageFolder, oPage.GetAttribute("ImageFile"));
            int nPageID = Insert(oDb, "ImportPage", "PageID", "DocID", oDocID, "ImageFile", "");
            string strImage = Path.Combine(ImageFolder, nPageID.ToString("X8") + Path.GetExtension(strFile));
            Directory.CreateDirectory(ImageFolder);
            File.Copy(strFile, strImage, true);
            Command(oDb, "UPDATE ImportPage SET ImageFile = @ImageFile, OriginalFileName = @OriginalFileName WHERE PageID = @PageID",
                "ImageFile", strImage, "OriginalFileName", strFile, "PageID", nPageID).Execute();
        }

        private static int Number(XmlElement oElement, string strAttribute, int nMin, int nMax)
        {
            int n;
            string strValue = oElement.GetAttribute(strAttribute);
            if (!int.TryParse(strValue, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out n) || n < nMin || n > nMax)
                throw new InvalidDataException(string.Format("{0} \"{1}\" of {2} is no number from {3} to {4}.", strAttribute, strValue, oElement.Name, nMin, nMax));
            return n;
        }

        // Adds a row and answers its new key.
        private static int Insert(KdoDatabase oDb, string strTable, string strKey, string strColumn1, object oValue1, string strColumn2, object oValue2)
        {
            KdoRecordset oRow = oDb.OpenTableForInsert(strTable);
            oRow.AddNew();
            oRow.set_FieldValue(strColumn1, oValue1);
            oRow.set_FieldValue(strColumn2, oValue2);
            oRow.Update();
            return oRow.get_FieldValueLong(strKey);
        }

        private static XmlElement Append(XmlNode oParent, string strName)
        {
            return (XmlElement)oParent.AppendChild((oParent.OwnerDocument ?? (XmlDocument)oParent).CreateElement(strName));
        }

        private T Query<T>(Func<KdoDatabase, T> oWork)
        {
            KdoDatabase oDb = OpenDatabase(BatchID);
            try
            {
                return oWork(oDb);
            }
            finally
            {
                oDb.Close();
            }
        }

        internal static KdoDatabase OpenDatabase(int nBatchID)
        {
            KdoDatabase oDb = new KdoDatabase();
            oDb.OpenOldBatch(null, nBatchID);
            return oDb;
        }

        internal static KdoCommand Command(KdoDatabase oDb, string strSql, params object[] aoNamesAndValues)
        {
            KdoCommand oCommand = oDb.GetNewCommand(strSql);
            for (int i = 0; i < aoNamesAndValues.Length; i += 2)
                oCommand.AddParameter((string)aoNamesAndValues[i], aoNamesAndValues[i + 1]);
            return oCommand;
        }
    }
}
