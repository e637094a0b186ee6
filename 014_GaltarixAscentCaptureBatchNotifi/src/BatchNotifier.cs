using System;
using System.Runtime.InteropServices;
using System.Threading;

namespace Galtarix.AscentCapture.BatchNotification
{
    /// <summary>
    /// Tells a module (by its capture process ID) that a batch is available for it: the module's
    /// notifier waits on that process ID's batch notification event (Utility.CreateEvent), which
    /// RaiseBatchAvailableEvent signals, and, with a wait interval, also polls every so many
    /// seconds. Each time BatchAvailableEventHandler is raised, on the notifier's own thread.
    /// </summary>
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces(typeof(IBatchNotificationEvents))]
    public class BatchNotifier
    {
        public event BatchAvailableEventDelegate BatchAvailableEventHandler;

        private EventWaitHandle m_oBatchEvent;
        private readonly ManualResetEvent m_oStop = new ManualResetEvent(false);
        private Thread m_oThread;
        private int m_nWaitMilliseconds;

        /// <summary>
        /// Starts waiting for the process ID's batches. A new event starts signalled, so the first
        /// notification comes at once. nWaitInterval is in seconds; 0 or less waits for signals only.
        /// </summary>
        public void EnableBatchNotificationEvents(Int32 lACProcessID, Int32 nWaitInterval)
        {
            m_oBatchEvent = Utility.CreateEvent(lACProcessID);
            m_nWaitMilliseconds = nWaitInterval > 0 ? nWaitInterval * 1000 : Timeout.Infinite;
            m_oStop.Reset();
            m_oThread = new Thread(WaitForBatches) { IsBackground = true, Name = "BatchNotifier" };
            m_oThread.Start();
        }

        private void WaitForBatches()
        {
            WaitHandle[] aoHandles = { m_oStop, m_oBatchEvent };
            while (WaitHandle.WaitAny(aoHandles, m_nWaitMilliseconds) != 0)
            {
                m_oBatchEvent.Reset();
                BatchAvailableEventDelegate oHandler = BatchAvailableEventHandler;
                if (oHandler != null)
                    oHandler();
            }
        }

        /// <summary>
        /// Stops waiting. It blocks until the notification being delivered, if any, has returned.
        /// </summary>
        public void DisableBatchNotificationEvents()
        {
            if (m_oThread == null)
                return;
            m_oStop.Set();
            m_oThread.Join();
            m_oThread = null;
            m_oBatchEvent.Close();
        }

        /// <summary>Signals the batch notification event of the module with that process ID.</summary>
        public void RaiseBatchAvailableEvent(Int32 lACProcessID)
        {
            using (EventWaitHandle oEvent = Utility.CreateEvent(lACProcessID))
                oEvent.Set();
        }
    }
}
