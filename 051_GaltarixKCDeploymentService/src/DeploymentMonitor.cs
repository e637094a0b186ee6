using System;
using System.IO;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.KCDeploymentService
{
    /// <summary>
    /// Runs the DeploymentBackgroundWorker over the customizations of the server
    /// (&lt;ServerPath&gt;\Customizations, one folder each), deploying them through the local
    /// working folder &lt;LocalPath&gt;\Customizations into the program folder (ExePath). The daily
    /// time of the check comes from the time file DeploymentTime.txt of the server's
    /// customizations folder (its first line, a time of day); a watcher follows its changes. While
    /// there is no valid time file the worker deploys nothing, and the recreate timer looks for
    /// the file again every minute.
    /// </summary>
    internal class DeploymentMonitor : IDisposable
    {
        private const string cm_strCustomizationsFolder = "Customizations";
        private const string cm_strTimeFileName = "DeploymentTime.txt";
        private const double cm_dRecreateInterval = 60 * 1000;

        internal System.Timers.Timer m_oRecreateFileWatcherTimer = new System.Timers.Timer(cm_dRecreateInterval);
        private DeploymentBackgroundWorker m_oWorker;
        private FileSystemWatcher m_oTimeFileWatcher;
        private string m_strServerCustomizations;
        private readonly object m_oLock = new object();
        private bool m_bDisposed;

        public void InitializeDeploymentMonitor()
        {
            m_strServerCustomizations = Path.Combine(AscentInfo.ServerPath, cm_strCustomizationsFolder);
            m_oWorker = new DeploymentBackgroundWorker(m_strServerCustomizations,
                Path.Combine(AscentInfo.LocalPath, cm_strCustomizationsFolder), AscentInfo.ExePath, AscentInfo.StationID);
            m_oRecreateFileWatcherTimer.Elapsed += delegate { ReadTimeFile(); };
            ReadTimeFile();
            m_oWorker.OnStart();
        }

        /// <summary>The worker scans at its next poll, as when the check time has come.</summary>
        public void ForceDeployment()
        {
            m_oWorker.UpdateTime = DateTime.Now;
        }

        public DateTime GetBackgroundWorkerScanTime()
        {
            return m_oWorker.UpdateTime;
        }

        /// <summary>
        /// Watches the time file (the watcher made again when it is missing) and hands its time to
        /// the worker; the recreate timer runs while the file is missing or not valid.
        /// </summary>
        private void ReadTimeFile()
        {
            lock (m_oLock)
            {
                if (m_bDisposed)
                {
                    return;
                }
                try
                {
                    if (m_oTimeFileWatcher == null && Directory.Exists(m_strServerCustomizations))
                    {
                        m_oTimeFileWatcher = new FileSystemWatcher(m_strServerCustomizations, cm_strTimeFileName);
                        m_oTimeFileWatcher.Changed += delegate { ReadTimeFile(); };
                        m_oTimeFileWatcher.Created += delegate { ReadTimeFile(); };
                        m_oTimeFileWatcher.Deleted += delegate { ReadTimeFile(); };
                        m_oTimeFileWatcher.Renamed += delegate { ReadTimeFile(); };
                        m_oTimeFileWatcher.Error += delegate { DisposeWatcher(); ReadTimeFile(); };
                        m_oTimeFileWatcher.EnableRaisingEvents = true;
                    }

                    DateTime oTime = DateTime.MinValue;
                    string strTimeFile = Path.Combine(m_strServerCustomizations, cm_strTimeFileName);
                    string[] astrLines = File.Exists(strTimeFile) ? File.ReadAllLines(strTimeFile) : new string[0];
                    bool bValid = astrLines.Length > 0 && DateTime.TryParse(astrLines[0], out oTime);
                    m_oWorker.ValidTimeFileExists = bValid;
                    if (bValid)
                    {
                        m_oWorker.SetDeploymentCheckTime(DateTime.Today + oTime.TimeOfDay);
                    }
                    m_oRecreateFileWatcherTimer.Enabled = !bValid || m_oTimeFileWatcher == null;
                }
                catch (Exception oException)
                {
                    LogUtility.LogCaptureError(oException);
                    m_oRecreateFileWatcherTimer.Enabled = true;
                }
            }
        }

        private void DisposeWatcher()
        {
            lock (m_oLock)
            {
                if (m_oTimeFileWatcher != null)
                {
                    m_oTimeFileWatcher.Dispose();
                    m_oTimeFileWatcher = null;
                }
            }
        }

        public void Dispose()
        {
            lock (m_oLock)
            {
                m_bDisposed = true;
            }
            m_oRecreateFileWatcherTimer.Dispose();
            DisposeWatcher();
            if (m_oWorker != null)
            {
                m_oWorker.OnStop();
            }
        }
    }
}
