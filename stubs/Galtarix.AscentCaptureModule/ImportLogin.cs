// Stand-in for the capture runtime's import interface (COM library Galtarix.AscentCaptureModule),
// through which an import program logs in to the capture system and creates batches with their
// folders, documents, pages and field values. The capture system is not here. This stand-in
// checks the login against the user profiles (Galtarix.PFCapture), finds the batch class by name
// in the system database (table BatchDef) and records each batch in the data layer's batch
// database (<ServerPath>\Batches\<BatchID>\Batch.db: the Batch row and the Import* tables of
// Sql\Batch\Schema\038_Import.sql); each page's file is copied to the batch's image folder,
// <ImageDir of the batch class, else <ServerPath>\Images>\<BatchID as 8 hex digits>. Errors go to
// the product's error log (Logs\ERR_yyMM.txt under the local path).
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using Galtarix.IKdoLib;
using Galtarix.PFCapture;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Log;

namespace Galtarix.AscentCaptureModule
{
    public class ImportLogin
    {
        private readonly CaptureLog m_oLog = new CaptureLog();
        private string m_strUserID;

        /// <summary>The licence instance of the importing program. The stand-in takes no licence.</summary>
        public int LicInstanceID { get; set; }

        /// <summary>Logs in; a user ID and password that the user profiles refuse throw.</summary>
        public void Login(string strUserID, string strPassword)
        {
            using (ProfileCapture oProfile = new ProfileCapture { SharedUserProfileModel = false })
            {
                oProfile.InitProfileCapture();
                if (!oProfile.ValidateUser(false, strUserID, strPassword))
                    throw new UnauthorizedAccessException("The user ID or password is not valid: " + strUserID);
            }
            m_strUserID = strUserID;
        }

        public void Logout()
        {
            m_strUserID = null;
        }

        /// <summary>Makes an open batch of the named batch class; an unknown class throws.</summary>
        public ImportBatch CreateBatch(string strBatchClassName, string strName)
        {
            if (m_strUserID == null)
                throw new InvalidOperationException("Not logged in.");
            KdoDatabase oSystem = new KdoDatabase();
            oSystem.Open();
            try
            {
                KdoCommand oCommand = oSystem.GetNewCommand("SELECT BatchDefID, ImageDir FROM BatchDef WHERE Name = @Name");
                oCommand.AddParameter("Name", strBatchClassName);
                KdoRecordset oClass = oCommand.OpenRecordset();
                if (oClass.EOF)
                    throw new ArgumentException("There is no batch class " + strBatchClassName + ".");
                string strImageDir = oClass.get_FieldValueString("ImageDir");
                if (strImageDir.Length == 0)
                    strImageDir = Path.Combine(AscentInfo.ServerPath, "Images");

                // The next batch ID follows the highest of the batch folders.
                string strBatches = Path.Combine(AscentInfo.ServerPath, "Batches");
                Directory.CreateDirectory(strBatches);
                int nBatchID = 1 + Directory.GetDirectories(strBatches).Select(d =>
                {
                    int n;
                    return int.TryParse(Path.GetFileName(d), NumberStyles.None, CultureInfo.InvariantCulture, out n) ? n : 0;
                }).DefaultIfEmpty(0).Max();

                KdoDatabase oBatch = new KdoDatabase();
                oBatch.CreateBatch(oSystem, oClass.get_FieldValueLong("BatchDefID"), nBatchID, strName);
                oCommand = oBatch.GetNewCommand("INSERT INTO ImportBatch (BatchID, UserID, State) VALUES (@BatchID, @UserID, 'Open')");
                oCommand.AddParameter("BatchID", nBatchID);
                oCommand.AddParameter("UserID", m_strUserID);
                oCommand.Execute();
                return new ImportBatch(oBatch, nBatchID, Path.Combine(strImageDir, nBatchID.ToString("X8")));
            }
            finally
            {
                oSystem.Close();
            }
        }

        /// <summary>Writes an error to the product's error log.</summary>
        public void LogError(int nError, int nError2, int nError3, string strMessage, string strStack, int nDetail)
        {
            m_oLog.LogError("ImportLogin", nError, nError2, nError3, nDetail, 0, strMessage, "", strStack);
        }
    }

    /// <summary>A batch being imported, open in its batch database.</summary>
    public class ImportBatch
    {
        private readonly KdoDatabase m_oDb;
        private readonly string m_strImageFolder;

        internal ImportBatch(KdoDatabase oDb, int nBatchID, string strImageFolder)
        {
            m_oDb = oDb;
            BatchID = nBatchID;
            m_strImageFolder = strImageFolder;
        }

        public int BatchID { get; private set; }

        public string Description
        {
            set { Run("UPDATE ImportBatch SET Description = @Value WHERE BatchID = @BatchID", "Value", value, "BatchID", BatchID); }
        }

        public int Priority
        {
            set { Run("UPDATE ImportBatch SET Priority = @Value WHERE BatchID = @BatchID", "Value", value, "BatchID", BatchID); }
        }

        public void SetBatchField(string strName, string strValue)
        {
            AddField("Batch", BatchID, null, null, strName, strValue);
        }

        public void SetExpectedTotal(string strName, string strValue)
        {
            AddField("Total", BatchID, null, null, strName, strValue);
        }

        /// <summary>A folder under the parent folder, or under the batch when the parent is null.</summary>
        public ImportFolder CreateFolder(ImportFolder oParent, string strFolderClass)
        {
            return new ImportFolder(this, Insert("ImportFolder", "FolderID", "ParentFolderID", oParent == null ? null : (object)oParent.FolderID, "FolderClass", strFolderClass));
        }

        /// <summary>A document in the folder, or under the batch when the folder is null.</summary>
        public ImportDocument CreateDocument(ImportFolder oFolder, string strFormType)
        {
            return new ImportDocument(this, Insert("ImportDocument", "DocID", "FolderID", oFolder == null ? null : (object)oFolder.FolderID, "FormType", strFormType));
        }

        /// <summary>Copies the page's file into the batch; a loose page of the batch when the document is null.</summary>
        public void ImportPage(ImportDocument oDocument, string strFile, string strOriginalFileName)
        {
            byte[] abImage = File.ReadAllBytes(strFile);
            int nPageID = Insert("ImportPage", "PageID", "DocID", oDocument == null ? null : (object)oDocument.DocID, "ImageFile", "");
            string strImage = Path.Combine(m_strImageFolder, nPageID.ToString("X8") + Path.GetExtension(strFile));
            Directory.CreateDirectory(m_strImageFolder);
            File.WriteAllBytes(strImage, abImage);
            Run("UPDATE ImportPage SET ImageFile = @ImageFile, OriginalFileName = @OriginalFileName WHERE PageID = @PageID",
                "ImageFile", strImage, "OriginalFileName", strOriginalFileName, "PageID", nPageID);
        }

        /// <summary>Hands the finished batch on: it is Ready.</summary>
        public void Close()
        {
            Run("UPDATE ImportBatch SET State = 'Ready' WHERE BatchID = @BatchID", "BatchID", BatchID);
            m_oDb.Close();
        }

        /// <summary>Removes the batch with its database and images.</summary>
        public void Delete()
        {
            m_oDb.Close();
            new KdoDatabase().DeleteBatch(BatchID);
            if (Directory.Exists(m_strImageFolder))
                Directory.Delete(m_strImageFolder, true);
        }

        internal void AddField(string strOwner, int nOwnerID, string strTable, object oRow, string strName, string strValue)
        {
            Run("INSERT INTO ImportField (Owner, OwnerID, TableName, RowNumber, Name, Value) VALUES (@Owner, @OwnerID, @TableName, @RowNumber, @Name, @Value)",
                "Owner", strOwner, "OwnerID", nOwnerID, "TableName", strTable, "RowNumber", oRow, "Name", strName, "Value", strValue);
        }

        // Adds a row and answers its new key.
        private int Insert(string strTable, string strKey, string strColumn1, object oValue1, string strColumn2, object oValue2)
        {
            KdoRecordset oRow = m_oDb.OpenTableForInsert(strTable);
            oRow.AddNew();
            oRow.set_FieldValue(strColumn1, oValue1);
            oRow.set_FieldValue(strColumn2, oValue2);
            oRow.Update();
            return oRow.get_FieldValueLong(strKey);
        }

        private void Run(string strSql, params object[] aoNamesAndValues)
        {
            KdoCommand oCommand = m_oDb.GetNewCommand(strSql);
            for (int i = 0; i < aoNamesAndValues.Length; i += 2)
                oCommand.AddParameter((string)aoNamesAndValues[i], aoNamesAndValues[i + 1]);
            oCommand.Execute();
        }
    }

    public class ImportFolder
    {
        private readonly ImportBatch m_oBatch;

        internal ImportFolder(ImportBatch oBatch, int nFolderID)
        {
            m_oBatch = oBatch;
            FolderID = nFolderID;
        }

        public int FolderID { get; private set; }

        public void SetIndexField(string strName, string strValue)
        {
            m_oBatch.AddField("Folder", FolderID, null, null, strName, strValue);
        }
    }

    public class ImportDocument
    {
        private readonly ImportBatch m_oBatch;

        internal ImportDocument(ImportBatch oBatch, int nDocID)
        {
            m_oBatch = oBatch;
            DocID = nDocID;
        }

        public int DocID { get; private set; }

        public void SetIndexField(string strName, string strValue)
        {
            m_oBatch.AddField("Document", DocID, null, null, strName, strValue);
        }

        /// <summary>A field of the row (from 1) of the document's table.</summary>
        public void SetTableField(string strTable, int nRow, string strName, string strValue)
        {
            m_oBatch.AddField("Document", DocID, strTable, nRow, strName, strValue);
        }
    }
}
