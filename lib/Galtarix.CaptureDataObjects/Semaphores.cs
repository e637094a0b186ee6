using System;
using Galtarix.IKdoLib;

namespace Galtarix.CaptureDataObjects
{
    /// <summary>
    /// A lock on administration data, held across processes: a logical semaphore of the system
    /// database named after what it guards. Seize raises the database layer's error
    /// (DorvolinDbException) when another holder has it; Relinquish and Dispose let it go.
    /// </summary>
    public abstract class CaptureDataSemaphore : IDisposable
    {
        private IKdoSemaphore m_oSemaphore;

        protected void SeizeNamed(string strName)
        {
            Relinquish();
            KdoDatabase oDatabase = new KdoDatabase();
            try
            {
                oDatabase.Open();
                m_oSemaphore = oDatabase.GetSemaphore(SemaphoreType.SemaphoreTypeLogical, strName);
            }
            finally
            {
                oDatabase.Close();
            }
            m_oSemaphore.Seize(false, 0, 0);
        }

        public void Relinquish()
        {
            if (m_oSemaphore != null && m_oSemaphore.IsSeized)
                m_oSemaphore.Relinquish();
            m_oSemaphore = null;
        }

        public void Dispose()
        {
            Relinquish();
        }
    }

    /// <summary>The whole administration: one editor at a time.</summary>
    public class AdminSemaphore : CaptureDataSemaphore
    {
        public void Seize() { SeizeNamed("Admin"); }
    }

    /// <summary>The publishing of a batch class, by name.</summary>
    public class PublishSemaphore : CaptureDataSemaphore
    {
        public void Seize(string strName) { SeizeNamed("Publish." + strName); }
    }

    public class FieldTypeSemaphore : CaptureDataSemaphore
    {
        public void Seize(int nFieldTypeID) { SeizeNamed("FieldType." + nFieldTypeID); }
    }

    public class DocumentClassSemaphore : CaptureDataSemaphore
    {
        public void Seize(int nDocumentClassID) { SeizeNamed("DocumentClass." + nDocumentClassID); }
    }

    public class FolderClassSemaphore : CaptureDataSemaphore
    {
        public void Seize(int nFolderClassID) { SeizeNamed("FolderClass." + nFolderClassID); }
    }

    public class BatchClassSemaphore : CaptureDataSemaphore
    {
        public void Seize(int nBatchClassID) { SeizeNamed("BatchClass." + nBatchClassID); }
    }
}
