using System;
using System.Diagnostics;
using System.IO;
using Galtarix.Tests.AcisRemote;
using Microsoft.Win32;
using Xunit;

namespace Galtarix.Tests.Licensing
{
    /// <summary>
    /// A licence server (whose engine holds no licence) of a test's own, on a free port, started as
    /// its start runs it (bin/Galtarix.SAL.Server.exe, on the port of the client setting ServerPort).
    /// With bPointClient, this process's client setting points at it until Dispose puts the old one
    /// back; a program of another process is pointed at <see cref="Port"/> by the test itself.
    /// </summary>
    public sealed class TestLicenceServer : IDisposable
    {
        private const string cm_strClientKey = @"SOFTWARE\Galtarix\SALicClient";
        private readonly bool m_bPointClient;
        private readonly object m_oOldPort;
        private Process m_oProcess;

        public TestLicenceServer(bool bPointClient = true)
        {
            m_bPointClient = bPointClient;
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(cm_strClientKey))
                m_oOldPort = oKey.GetValue("ServerPort");
            Start();
        }

        public int Port { get; } = CentralSite.FreePort();

        private void Start()
        {
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(cm_strClientKey))
            {
                oKey.SetValue("ServerPort", Port);
                oKey.Flush();
                m_oProcess = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "Galtarix.SAL.Server.exe") + "\"")
                    { UseShellExecute = false, RedirectStandardOutput = true });
                string strListening = m_oProcess.StandardOutput.ReadLine() ?? "", strExpected = "Licence server listening on port " + Port + ";";
                if (!m_bPointClient) PutBack(oKey);
                if (!strListening.StartsWith(strExpected)) Stop();
                Assert.StartsWith(strExpected, strListening);
            }
        }

        private void Stop()
        {
            if (!m_oProcess.HasExited) m_oProcess.Kill();
            m_oProcess.WaitForExit();
            m_oProcess.Dispose();
        }

        private void PutBack(RegistryKey oKey)
        {
            if (m_oOldPort == null) oKey.DeleteValue("ServerPort");
            else oKey.SetValue("ServerPort", m_oOldPort);
        }

        /// <summary>Shuts the server down and starts it again on the same port.</summary>
        public void Restart()
        {
            Stop();
            Start();
        }

        public void Dispose()
        {
            Stop();
            if (!m_bPointClient)
                return;
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(cm_strClientKey))
                PutBack(oKey);
        }
    }
}
