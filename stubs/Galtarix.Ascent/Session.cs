// Stand-in for the capture runtime's session library (COM Galtarix.Ascent), through which an
// unattended module (049's AscentSession) logs in to the capture system, connects as a module and
// is handed batches. The capture system is not here: the session keeps its application name and
// connection, and its errors go to the product's error log (Logs\ERR_yyMM.txt under the local path).
using Galtarix.RENLETEC.Log;

namespace Galtarix.Ascent
{
    public class Session
    {
        private readonly CaptureLog m_oLog = new CaptureLog();

        /// <summary>The module (process ID) this session is connected as; 0 while not connected.</summary>
        public short ProcessID { get; private set; }

        public void CreateLogin()
        {
        }

        public void SetAppInfo(string strAppName, string strVersion)
        {
            m_oLog.SetAppInfo(strAppName, strVersion);
        }

        public void Connect(short nProcessID, string strUnused1, string strUnused2)
        {
            ProcessID = nProcessID;
        }

        public void LogError(int nError, string strMessage)
        {
            m_oLog.LogError("Session", nError, ProcessID, 0, 0, 0, strMessage, "", "");
        }

        public void Disconnect()
        {
            ProcessID = 0;
        }
    }

    /// <summary>A batch class as the runtime hands it with a batch: where its images lie.</summary>
    public class BatchClass
    {
        public string ImageDir { get; set; }
    }

    /// <summary>A batch that the runtime hands a module.</summary>
    public class Batch
    {
        public int Id { get; set; }
        public BatchClass BatchClass { get; set; }
    }
}
