// Stand-in for the capture runtime's forms-processing engine (COM Galtarix.AscForm,
// FormsProcessor), which the Forms Processing module (056's CImp) drives over its session: it
// opens the next batch waiting for the module, separates its pages into documents, enhances,
// identifies, registers and indexes them, reporting each step by an event, and closes the batch.
// The recognition engine is not here: a batch's documents are those its import made, with the
// form type the import gave (identified when the system database knows that form type), so only
// the opening, each document's creation and the closing are reported; nothing is separated,
// enhanced, identified, registered or indexed. A handler that sets suspend leaves the batch
// waiting, and the call ends with E_ABORT.
using System.Runtime.InteropServices;
using Galtarix.Ascent;

namespace Galtarix.AscForm
{
    public delegate void BatchEventHandler(Batch batch, ref bool suspend);
    public delegate void DocumentCreatedEventHandler(KCDocument document, int confidence, int difference, bool completed, ref bool suspend);
    public delegate void DocumentEventHandler(KCDocument document, ref bool suspend);
    public delegate void DocumentIdentifiedEventHandler(KCDocument document, int confidence, int difference, ref bool suspend);
    public delegate void DocumentConfidenceEventHandler(KCDocument document, int confidence, ref bool suspend);
    public delegate void FormsProcessorErrorEventHandler(string message, ref bool suspend);

    public class FormsProcessor
    {
        private const int E_ABORT = unchecked((int)0x80004004);
        private const int E_FAIL = unchecked((int)0x80004005);

        public event BatchEventHandler AfterBatchOpened;
        public event DocumentCreatedEventHandler AfterDocumentCreated;
        public event DocumentEventHandler AfterDocumentEnhanced;
        public event DocumentIdentifiedEventHandler AfterDocumentIdentified;
        public event DocumentConfidenceEventHandler AfterDocumentRegistered;
        public event DocumentConfidenceEventHandler AfterDocumentIndexed;
        public event FormsProcessorErrorEventHandler FormsProcessorError;
        public event BatchEventHandler BeforeBatchClosed;

        /// <summary>Processes the next waiting batch; with none waiting it ends with E_FAIL.</summary>
        public void ProcessNextBatch(Session session)
        {
            Batch oBatch = session.OpenNextBatch();
            if (oBatch == null)
                throw new COMException("No batch waits for forms processing.", E_FAIL);
            Process(oBatch);
        }

        public bool ProcessBatch(Session session, int batchId)
        {
            Process(session.OpenBatch(batchId));
            return true;
        }

        private void Process(Batch oBatch)
        {
            bool bSuspend = false;
            if (AfterBatchOpened != null)
                AfterBatchOpened(oBatch, ref bSuspend);
            foreach (KCDocument oDocument in oBatch.Documents)
            {
                if (!bSuspend && AfterDocumentCreated != null)
                    AfterDocumentCreated(oDocument, -1, 0, false, ref bSuspend);
            }
            if (!bSuspend && BeforeBatchClosed != null)
                BeforeBatchClosed(oBatch, ref bSuspend);
            if (bSuspend)
                throw new COMException("Forms processing was suspended.", E_ABORT);
            oBatch.Close();
        }
    }
}
