/*
 * Wraps the system database for the administration objects. A session opens one KdoDatabase when
 * it is built and runs positional-parameter queries on it. Each row object keeps only its session,
 * table name and ID, reads its row again for every column getter, and writes one column per
 * setter. Document classes hand out their index fields and plug-in associations as new row objects
 * on the same session. AbsSiteInfo instead holds one open recordset until Update, and
 * CAbsLoginClass uses its own connection to append ErrorLog rows.
 */
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

namespace Galtarix.AbsDB
{
    /// <summary>
    /// The collection getters below take this value but do not read it.
    /// </summary>
    public enum AbsCollType
    {
        kAbsCollAll = 0,
    }

    /// <summary>A session on the system database; hosts hand it to the objects they create.</summary>
    public abstract class AbsSession
    {
        /// <summary>
        /// The one connection of the session, opened in the constructor and shared by every object
        /// made with this session.
        /// </summary>
        private readonly KdoDatabase m_oDatabase = new KdoDatabase();

        protected AbsSession()
        {
            m_oDatabase.Open();
        }

        public KdoDatabase Database
        {
            get { return m_oDatabase; }
        }

        internal KdoRecordset Query(string strSql, params object[] aoParameters)
        {
            KdoCommand oCommand = m_oDatabase.GetNewCommand(strSql);
            for (int i = 0; i < aoParameters.Length; i++)
                oCommand.AddParameter("p" + i, aoParameters[i]);
            return oCommand.OpenRecordset();
        }
    }

    /// <summary>The administration module's session; its transaction covers the objects' changes.</summary>
    public class AbsAdminSession : AbsSession
    {
        /// <summary>
        /// These run on the session's one connection, and the objects' setters write through that
        /// same connection. Changes made between BeginTransaction and EndTransaction therefore
        /// commit together, and CancelTransaction rolls them back.
        /// </summary>
        public void BeginTransaction() { Database.BeginTransaction(); }
        public void EndTransaction() { Database.CommitTransaction(); }
        public void CancelTransaction() { Database.RollbackTransaction(); }
    }

    /// <summary>The session of a processing module.</summary>
    public class AbsOpsSession : AbsSession
    {
    }

    /// <summary>A row of a table, read when made; its setters write the column at once.</summary>
    public abstract class AbsObject
    {
        private readonly AbsSession m_oSession;
        private readonly string m_strTable;
        private readonly int m_nID;

        /// <summary>
        /// The table name also forms the key column's name, so the table must have a column named
        /// table + "ID".
        /// </summary>
        protected AbsObject(AbsSession oSession, string strTable, int nID)
        {
            m_oSession = oSession;
            m_strTable = strTable;
            m_nID = nID;
        }

        protected AbsSession Session { get { return m_oSession; } }
        protected int ID { get { return m_nID; } }

        protected KdoRecordset Row()
        {
            return m_oSession.Query("SELECT * FROM " + m_strTable + " WHERE " + m_strTable + "ID = @p0", m_nID);
        }

        /// <summary>
        /// Reads the row again, changes one column and writes it at once. Setting two properties
        /// takes two separate reads and updates.
        /// </summary>
        protected void Set(string strColumn, object oValue)
        {
            KdoRecordset oRs = Row();
            oRs.set_FieldValue(strColumn, oValue);
            oRs.Update();
        }
    }

    public class AbsDocumentDef : AbsObject
    {
        public AbsDocumentDef(AbsSession oSession, int nDocumentDefID) : base(oSession, "DocumentDef", nDocumentDefID) { }

        public string Name { get { return Row().get_FieldValueString("Name"); } }

        /// <summary>The class's index fields in order; the layer has one storage, so the first argument selects nothing.</summary>
        public AbsIndexFieldColl GetIndexFieldColl(int nStorage, AbsCollType eType)
        {
            AbsIndexFieldColl oColl = new AbsIndexFieldColl();
            // Ties on OrderNumber are broken by IndexFieldID, which keeps the order stable. Column
            // 0 is the selected IndexFieldID.
            for (KdoRecordset oRs = Session.Query("SELECT IndexFieldID FROM IndexField WHERE DocumentDefID = @p0 ORDER BY OrderNumber, IndexFieldID", ID); !oRs.EOF; oRs.MoveNext())
                oColl.Add(new AbsIndexField(Session, oRs.get_FieldValueLong(0)));
            return oColl;
        }

        /// <summary>
        /// Neither argument is read here. Associations come back in the order of their IDs.
        /// </summary>
        public AbsValidationPlugInAssocColl GetValidationPlugInAssocColl(int nStorage, AbsCollType eType)
        {
            AbsValidationPlugInAssocColl oColl = new AbsValidationPlugInAssocColl();
            for (KdoRecordset oRs = Session.Query("SELECT ValidationPlugInAssocID FROM ValidationPlugInAssoc WHERE DocumentDefID = @p0 ORDER BY ValidationPlugInAssocID", ID); !oRs.EOF; oRs.MoveNext())
                oColl.Add(new AbsValidationPlugInAssoc(Session, oRs.get_FieldValueLong(0)));
            return oColl;
        }
    }

    public class AbsIndexField : AbsObject
    {
        public AbsIndexField(AbsSession oSession, int nIndexFieldID) : base(oSession, "IndexField", nIndexFieldID) { }

        public string Name { get { return Row().get_FieldValueString("Name"); } }
    }

    public class AbsIndexFieldColl : List<AbsIndexField>
    {
    }

    public class AbsValidationPlugIn : AbsObject
    {
        public AbsValidationPlugIn(AbsSession oSession, int nValidationPlugInID) : base(oSession, "ValidationPlugIn", nValidationPlugInID) { }

        public string SetupProgID { get { return Row().get_FieldValueString("SetupProgID"); } }
        public string RuntimeProgID { get { return Row().get_FieldValueString("RuntimeProgID"); } }
    }

    /// <summary>A validation plug-in's association with a document class, with its settings.</summary>
    public class AbsValidationPlugInAssoc : AbsObject
    {
        public AbsValidationPlugInAssoc(AbsSession oSession, int nAssocID) : base(oSession, "ValidationPlugInAssoc", nAssocID) { }

        public int ValidationPlugInAssocID { get { return ID; } }
        public string Name { get { return Row().get_FieldValueString("Name"); } set { Set("Name", value); } }
        public int RuntimeEventsCaught { get { return Row().get_FieldValueLong("RuntimeEventsCaught"); } set { Set("RuntimeEventsCaught", value); } }
        public string ProcessOnlyIndexFieldName { get { return Row().get_FieldValueString("ProcessOnlyIndexFieldName"); } set { Set("ProcessOnlyIndexFieldName", value); } }
        public string CustomStorageString { get { return Row().get_FieldValueString("CustomStorageString"); } set { Set("CustomStorageString", value); } }
        /// <summary>
        /// Each access reads the foreign key again and returns a new object.
        /// </summary>
        public AbsDocumentDef DocumentDef { get { return new AbsDocumentDef(Session, Row().get_FieldValueLong("DocumentDefID")); } }
        public AbsValidationPlugIn ValidationPlugIn { get { return new AbsValidationPlugIn(Session, Row().get_FieldValueLong("ValidationPlugInID")); } }
    }

    public class AbsValidationPlugInAssocColl : List<AbsValidationPlugInAssoc>
    {
    }

    /// <summary>The site this installation is: the SiteInfo row; Update writes the changes.</summary>
    public class AbsSiteInfo
    {
        private readonly KdoRecordset m_oRs;

        /// <summary>
        /// Always the row with SiteInfoID = 1. The recordset stays open for this object's lifetime.
        /// </summary>
        internal AbsSiteInfo(KdoDatabase oDatabase)
        {
            m_oRs = oDatabase.OpenRecordset("SELECT * FROM SiteInfo WHERE SiteInfoID = 1");
        }

        /// <summary>
        /// The setters change only the open recordset; nothing reaches the database until Update.
        /// </summary>
        public string SiteGUID { get { return m_oRs.get_FieldValueString("SiteGUID"); } set { m_oRs.set_FieldValue("SiteGUID", value); } }
        public string SiteName { get { return m_oRs.get_FieldValueString("SiteName"); } set { m_oRs.set_FieldValue("SiteName", value); } }
        public short SiteID { get { return m_oRs.get_FieldValueShort("SiteID"); } set { m_oRs.set_FieldValue("SiteID", value); } }

        public void Update()
        {
            m_oRs.Update();
        }
    }

    /// <summary>A login to the system database: the site, and the error log of the administration objects.</summary>
    public interface AbsLogin
    {
        AbsSiteInfo SiteInfo { get; }
        void LogError(int nLogType, string strModule, int nLineNumber, int nBatchID, int nError1, int nError2, int nError3,
                      string strMessage, string strDetails, string strStack);
    }

    /// <summary>
    /// With ComImport and CoClass, `new CAbsLogin()` creates a CAbsLoginClass.
    /// </summary>
    [ComImport, Guid("5B9E2C41-7D3A-4F60-A8E1-2C6F0B9D4E73"), CoClass(typeof(CAbsLoginClass))]
    public interface CAbsLogin : AbsLogin
    {
    }

    public class CAbsLoginClass : CAbsLogin
    {
        private readonly KdoDatabase m_oDatabase = new KdoDatabase();

        public CAbsLoginClass()
        {
            m_oDatabase.Open();
        }

        public AbsSiteInfo SiteInfo
        {
            // Each access opens a new AbsSiteInfo, so changes must be updated through the same
            // instance they were made on.
            get { return new AbsSiteInfo(m_oDatabase); }
        }

        /// <summary>Adds a row to the ErrorLog table.</summary>
        public void LogError(int nLogType, string strModule, int nLineNumber, int nBatchID, int nError1, int nError2, int nError3,
                             string strMessage, string strDetails, string strStack)
        {
            KdoRecordset oRs = m_oDatabase.OpenTableForInsert("ErrorLog");
            oRs.AddNew();
            // The two arrays are paired by index and must keep the same order and length. The loop
            // runs over astrColumns.Length, so at i = 1 the column Module gets strModule.
            object[] aoValues = { nLogType, strModule, nLineNumber, nBatchID, nError1, nError2, nError3, strMessage, strDetails, strStack };
            string[] astrColumns = { "LogType", "Module", "LineNumber", "BatchID", "Error1", "Error2", "Error3", "Message", "Details", "Stack" };
            for (int i = 0; i < astrColumns.Length; i++)
                oRs.set_FieldValue(astrColumns[i], aoValues[i]);
            oRs.Update();
        }
    }
}
