// Stand-in for the capture runtime's batch library for custom modules (COM Galtarix.DBLite): a
// custom module logs in by its name, is handed the batches that wait for it, exchanges a batch with
// the runtime as XML files and closes it in a new state. The capture system is not here. The
// batches are those of the data layer's batch databases (<ServerPath>\Batches\<BatchID>\Batch.db)
// that an import has closed (ImportBatch State Ready, as stubs/Galtarix.AscentCaptureModule leaves
// them) and that the module has not closed yet (table BatchCustomModule): there is no workflow, so
// each module has each batch once, as with stubs/Galtarix.Ascent. Nothing locks a batch that a
// module holds open. No notification service is here: the session looks for new batches every few
// seconds.
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.DBLite
{
    public delegate void BatchAvailableEventHandler();

    public class RuntimeSession
    {
        private string m_strModule;
        private Timer m_oTimer;
        private int m_nWaiting;

        /// <summary>Raised, on the thread that logged in, when more batches wait for the module than before.</summary>
        public event BatchAvailableEventHandler BatchAvailable;

        public void Login(string strModuleName)
        {
            m_strModule = strModuleName;
            m_nWaiting = AvailableBatchCount;
            m_oTimer = new Timer { Interval = 5000 };
            m_oTimer.Tick += delegate
            {
                int nWaiting = AvailableBatchCount;
                if (nWaiting > m_nWaiting && BatchAvailable != null)
                    BatchAvailable();
                m_nWaiting = nWaiting;
            };
            m_oTimer.Start();
        }

        public void Logout()
        {
            if (m_oTimer != null)
                m_oTimer.Dispose();
            m_oTimer = null;
        }

        public int AvailableBatchCount
        {
            get { return WaitingBatchIDs().Count(); }
        }

        /// <summary>The waiting batch of the lowest ID, or null when none waits.</summary>
        public RuntimeBatch OpenNextBatch()
        {
            int nBatchID = WaitingBatchIDs().FirstOrDefault();
            return nBatchID == 0 ? null : new RuntimeBatch(nBatchID, m_strModule);
        }

        /// <summary>The batch of that ID, or null when it does not wait for the module.</summary>
        public RuntimeBatch OpenBatch(int nBatchID)
        {
            return WaitingBatchIDs().Contains(nBatchID) ? new RuntimeBatch(nBatchID, m_strModule) : null;
        }

        /// <summary>Any batch of that ID, waiting or not, to be read; there must be one.</summary>
        public RuntimeBatch GetBatch(int nBatchID)
        {
            return new RuntimeBatch(nBatchID, m_strModule);
        }

        /// <summary>
        /// The runtime's list of the waiting batches: the one picked (OK or a double click), or null
        /// when the list is cancelled.
        /// </summary>
        public RuntimeBatch SelectBatch()
        {
            List<RuntimeBatch> aoBatches = WaitingBatchIDs().Select(n => new RuntimeBatch(n, m_strModule)).ToList();
            using (Form oForm = new Form { Text = "Select Batch", ClientSize = new Size(320, 240), FormBorderStyle = FormBorderStyle.FixedDialog,
                MinimizeBox = false, MaximizeBox = false, ShowInTaskbar = false, StartPosition = FormStartPosition.CenterParent })
            {
                ListBox oList = new ListBox { Bounds = new Rectangle(8, 8, 304, 192) };
                oList.Items.AddRange(aoBatches.Select(b => (object)string.Format("{0}  {1} ({2})", b.BatchID, b.Name, b.BatchClassName)).ToArray());
                if (oList.Items.Count > 0)
                    oList.SelectedIndex = 0;
                oList.DoubleClick += delegate { oForm.DialogResult = DialogResult.OK; };
                Button oOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Bounds = new Rectangle(156, 208, 75, 24) };
                Button oCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(237, 208, 75, 24) };
                oForm.Controls.AddRange(new Control[] { oList, oOK, oCancel });
                oForm.AcceptButton = oOK;
                oForm.CancelButton = oCancel;
                return oForm.ShowDialog() == DialogResult.OK && oList.SelectedIndex >= 0 ? aoBatches[oList.SelectedIndex] : null;
            }
        }

        private IEnumerable<int> WaitingBatchIDs()
        {
            string strBatches = Path.Combine(AscentInfo.ServerPath, "Batches");
            if (!Directory.Exists(strBatches))
                return Enumerable.Empty<int>();
            return Directory.GetDirectories(strBatches)
                .Select(d => { int n; return int.TryParse(Path.GetFileName(d), NumberStyles.None, CultureInfo.InvariantCulture, out n) ? n : 0; })
                .Where(n => n > 0 && File.Exists(Path.Combine(strBatches, n.ToString(CultureInfo.InvariantCulture), "Batch.db")) && Waits(n))
                .OrderBy(n => n).ToList();
        }

        private bool Waits(int nBatchID)
        {
            KdoDatabase oDb = RuntimeBatch.OpenDatabase(nBatchID);
            try
            {
                return !RuntimeBatch.Command(oDb, "SELECT 1 FROM ImportBatch WHERE State = 'Ready' AND NOT EXISTS (SELECT 1 FROM BatchCustomModule WHERE Name = @Name)",
                    "Name", m_strModule).OpenRecordset().EOF;
            }
            finally
            {
                oDb.Close();
            }
        }
    }
}
