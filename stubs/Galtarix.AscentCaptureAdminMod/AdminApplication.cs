// Stand-in for the Administration module's application object (COM Galtarix.AscentCaptureAdminMod,
// AdminApplication), which the module sets as Application on its extensions and setup panels. The
// module is not here: its host (examples/AdminModuleHost, or a test) makes the application and
// picks the active batch class. The setup objects are rows of the system database: batch classes
// (BatchDef), document classes (DocumentDef) with their index fields (IndexField), field types
// (FieldType), folder classes (FolderDef) with theirs (FolderIndexField), recognition profiles
// (RecognitionProfile), and a batch class's custom storage strings (BatchDefCustomStorage,
// Sql\Admin\Schema\).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Runtime.CompilerServices;
using Galtarix.IKdoLib;

namespace Galtarix.AscentCaptureAdminMod
{
    public class AdminApplication
    {
        /// <summary>The batch class selected in the module (by its host).</summary>
        public BatchClass ActiveBatchClass { get; set; }

        public BatchClasses BatchClasses
        {
            get { return new BatchClasses(Read("SELECT BatchDefID, Name FROM BatchDef ORDER BY Name", r => new BatchClass(r.get_FieldValueLong(0), r.get_FieldValueString(1)))); }
        }

        public DocumentClasses DocumentClasses
        {
            get
            {
                return new DocumentClasses(Read("SELECT DocumentDefID, Name FROM DocumentDef ORDER BY Name", r =>
                {
                    DocumentClass oClass = new DocumentClass { Name = r.get_FieldValueString(1) };
                    AddIndexFields(oClass.IndexFields, "SELECT Name FROM IndexField WHERE DocumentDefID = @ID ORDER BY OrderNumber", r.get_FieldValueLong(0));
                    return oClass;
                }));
            }
        }

        public FieldTypes FieldTypes
        {
            get { return new FieldTypes(Read("SELECT Name FROM FieldType ORDER BY Name", r => new FieldType { Name = r.get_FieldValueString(0) })); }
        }

        public FolderClasses FolderClasses
        {
            get
            {
                return new FolderClasses(Read("SELECT FolderDefID, Name FROM FolderDef ORDER BY Name", r =>
                {
                    FolderClass oClass = new FolderClass { Name = r.get_FieldValueString(1) };
                    AddIndexFields(oClass.IndexFields, "SELECT Name FROM FolderIndexField WHERE FolderDefID = @ID ORDER BY OrderNumber", r.get_FieldValueLong(0));
                    return oClass;
                }));
            }
        }

        public RecognitionProfs RecognitionProfs
        {
            get { return new RecognitionProfs(Read("SELECT Name FROM RecognitionProfile ORDER BY Name", r => new RecognitionProf { Name = r.get_FieldValueString(0) })); }
        }

        private static void AddIndexFields(IndexFields oFields, string strSql, int nID)
        {
            foreach (IndexField oField in Read(strSql, r => new IndexField { Name = r.get_FieldValueString(0) }, nID))
                oFields.Add(oField);
        }

        /// <summary>The rows of a query (with the ID as @ID, when one is given).</summary>
        private static IList<T> Read<T>(string strSql, Func<KdoRecordset, T> oMake, int? nID = null)
        {
            List<T> oList = new List<T>();
            KdoDatabase oDb = new KdoDatabase();
            oDb.Open();
            try
            {
                KdoCommand oCommand = oDb.GetNewCommand(strSql);
                if (nID.HasValue)
                    oCommand.AddParameter("ID", nID.Value);
                for (KdoRecordset oRs = oCommand.OpenRecordset(); !oRs.EOF; oRs.MoveNext())
                    oList.Add(oMake(oRs));
            }
            finally
            {
                oDb.Close();
            }
            return oList;
        }
    }

    /// <summary>A batch class (a BatchDef row).</summary>
    public class BatchClass
    {
        private readonly int m_nBatchDefID;

        internal BatchClass(int nBatchDefID, string strName)
        {
            m_nBatchDefID = nBatchDefID;
            Name = strName;
        }

        public string Name { get; private set; }

        /// <summary>
        /// A string that an extension keeps with the batch class under a name of its own. Reading a
        /// name that was never stored throws.
        /// </summary>
        [IndexerName("CustomStorageString")]
        public string this[string strName]
        {
            get
            {
                KdoDatabase oDb = Open();
                try
                {
                    KdoRecordset oRs = Command(oDb, "SELECT Value FROM BatchDefCustomStorage WHERE BatchDefID = @BatchDefID AND Name = @Name", strName).OpenRecordset();
                    if (oRs.EOF)
                        throw new ArgumentException("Batch class " + Name + " has no custom storage string " + strName + ".");
                    return oRs.get_FieldValueString(0);
                }
                finally
                {
                    oDb.Close();
                }
            }
            set
            {
                KdoDatabase oDb = Open();
                try
                {
                    KdoCommand oCommand = Command(oDb, "INSERT OR REPLACE INTO BatchDefCustomStorage (BatchDefID, Name, Value) VALUES (@BatchDefID, @Name, @Value)", strName);
                    oCommand.AddParameter("Value", value);
                    oCommand.Execute();
                }
                finally
                {
                    oDb.Close();
                }
            }
        }

        private static KdoDatabase Open()
        {
            KdoDatabase oDb = new KdoDatabase();
            oDb.Open();
            return oDb;
        }

        private KdoCommand Command(KdoDatabase oDb, string strSql, string strName)
        {
            KdoCommand oCommand = oDb.GetNewCommand(strSql);
            oCommand.AddParameter("BatchDefID", m_nBatchDefID);
            oCommand.AddParameter("Name", strName);
            return oCommand;
        }
    }

    /// <summary>A field type (a FieldType row).</summary>
    public class FieldType
    {
        public string Name { get; set; }
    }

    public class BatchClasses : ReadOnlyCollection<BatchClass>
    {
        internal BatchClasses(IList<BatchClass> oList) : base(oList) { }
    }

    public class DocumentClasses : ReadOnlyCollection<DocumentClass>
    {
        internal DocumentClasses(IList<DocumentClass> oList) : base(oList) { }
    }

    public class FieldTypes : ReadOnlyCollection<FieldType>
    {
        internal FieldTypes(IList<FieldType> oList) : base(oList) { }
    }

    public class FolderClasses : ReadOnlyCollection<FolderClass>
    {
        internal FolderClasses(IList<FolderClass> oList) : base(oList) { }
    }

    public class RecognitionProfs : ReadOnlyCollection<RecognitionProf>
    {
        internal RecognitionProfs(IList<RecognitionProf> oList) : base(oList) { }
    }
}
