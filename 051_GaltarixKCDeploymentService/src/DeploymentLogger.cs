/*
 * Appends one tab-separated line per deployment result to two log files: the station's log in the
 * server customizations folder and Deployment.log in the local one. The three public methods only
 * choose the result text. Log builds the line and writes it to each file on its own.
 */
using System;
using System.IO;

namespace Galtarix.KCDeploymentService
{
    /// <summary>
    /// The results of this station's deployments, one line each (time, station, customization,
    /// version, result): in &lt;StationID&gt;.log of the server's customizations folder, where the
    /// administrator sees every station, and in Deployment.log of the local working folder.
    /// </summary>
    internal class DeploymentLogger
    {
        private readonly string m_strServerLog;
        private readonly string m_strLocalLog;
        private readonly string m_strStationID;

        public DeploymentLogger(string strServerCustomizations, string strLocalCustomizations, string strStationID)
        {
            // The server log is named after the station, e.g. station ID 07 gives 07.log.
            m_strServerLog = Path.Combine(strServerCustomizations, strStationID + ".log");
            m_strLocalLog = Path.Combine(strLocalCustomizations, "Deployment.log");
            m_strStationID = strStationID;
        }

        public void LogComplete(string strName, string strVersion)
        {
            Log(strName, strVersion, KCDeployRes.DeploymentCompleted);
        }

        public void LogPendingReboot(string strName, string strVersion)
        {
            Log(strName, strVersion, KCDeployRes.DeploymentPendingReboot);
        }

        public void LogFailure(string strName, string strVersion, string strMessage)
        {
            Log(strName, strVersion, string.Format(KCDeployRes.UnexpectedDeploymentError, strMessage));
        }

        private void Log(string strName, string strVersion, string strResult)
        {
            // Line breaks in the result become spaces, so a multi-line error message stays on one
            // line of the log.
            string strLine = string.Join("\t", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), m_strStationID, strName, strVersion,
                strResult.Replace("\r", " ").Replace("\n", " ")) + Environment.NewLine;
            foreach (string strLog in new string[] { m_strServerLog, m_strLocalLog })
            {
                try
                {
                    // Creates the folder when it is missing, so the first entry can be written.
                    Directory.CreateDirectory(Path.GetDirectoryName(strLog));
                    File.AppendAllText(strLog, strLine);
                }
                catch (Exception oException)
                {
                    // A failure on one file is logged and does not stop the write to the other.
                    LogUtility.LogCaptureError(oException);
                }
            }
        }
    }
}
