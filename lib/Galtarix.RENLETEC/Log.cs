using System;
using System.Diagnostics;
using System.IO;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.RENLETEC.Log
{
    public enum LogLevel
    {
        SEVERE,
        LogLevelBasic
    }

    /// <summary>
    /// The product's error log: one line per error in Logs\ERR_yyMM.txt under the local path,
    /// tab-separated, naming the time, station, application and the caller's numbers and texts.
    /// </summary>
    public class CaptureLog
    {
        private string m_strAppName = Process.GetCurrentProcess().ProcessName;
        private string m_strAppVersion = "";

        public void SetAppInfo(string strAppName, string strAppVersion)
        {
            m_strAppName = strAppName;
            m_strAppVersion = strAppVersion;
        }

        public void LogError(string strSource, int n1, int n2, int n3, int n4, int n5,
                             string strMessage, string strDetails, string strStack)
        {
            string strFolder = Path.Combine(AscentInfo.LocalPath ?? Path.GetTempPath(), "Logs");
            Directory.CreateDirectory(strFolder);
            string strLine = string.Join("\t", new string[] {
                DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), AscentInfo.StationID, m_strAppName, m_strAppVersion,
                strSource, n1.ToString(), n2.ToString(), n3.ToString(), n4.ToString(), n5.ToString(),
                strMessage, strDetails, strStack }).Replace("\r", " ").Replace("\n", " ");
            File.AppendAllText(Path.Combine(strFolder, "ERR_" + DateTime.Now.ToString("yyMM") + ".txt"), strLine + Environment.NewLine);
        }
    }

    /// <summary>Debug log of a block of code: exceptions and variables go to the trace listeners.</summary>
    public class KdbLog : IDisposable
    {
        public void Log(Exception oException)
        {
            Trace.WriteLine(oException.ToString());
        }

        public void LogVariable(string strName, object oValue)
        {
            Trace.WriteLine(strName + " = " + oValue);
        }

        public void Assert(bool bCondition, string strMessage)
        {
            Trace.WriteLineIf(!bCondition, "Assertion failed: " + strMessage);
        }

        public void Dispose()
        {
            Trace.Flush();
        }
    }
}
