using System;
using Galtarix.SAL.Server;
using Galtarix.Tests.AcisRemote;
using Microsoft.Win32;

namespace Galtarix.Tests.Licensing
{
    /// <summary>
    /// A licence server (whose engine holds no licence) of a test's own, on a free port. With
    /// bPointClient, this process's client setting points at it until Dispose puts the old one back;
    /// a program of another process is pointed at <see cref="Port"/> by the test itself.
    /// </summary>
    public sealed class TestLicenceServer : IDisposable
    {
        private const string cm_strClientKey = @"SOFTWARE\Galtarix\SALicClient";
        private readonly SALicSvrOptions m_oOptions = new SALicSvrOptions { LegacyServerPort = CentralSite.FreePort() };
        private readonly bool m_bPointClient;
        private readonly object m_oOldPort;
        private SALicServerHost m_oHost;

        public TestLicenceServer(bool bPointClient = true)
        {
            m_bPointClient = bPointClient;
            if (bPointClient)
            {
                using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(cm_strClientKey))
                {
                    m_oOldPort = oKey.GetValue("ServerPort");
                    oKey.SetValue("ServerPort", Port);
                }
            }
            m_oHost = new SALicServerHost(m_oOptions);
        }

        public int Port { get { return m_oOptions.LegacyServerPort; } }

        /// <summary>Shuts the server down and starts it again on the same port.</summary>
        public void Restart()
        {
            m_oHost.Dispose();
            m_oHost = new SALicServerHost(m_oOptions);
        }

        public void Dispose()
        {
            m_oHost.Dispose();
            if (!m_bPointClient)
                return;
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(cm_strClientKey))
            {
                if (m_oOldPort == null) oKey.DeleteValue("ServerPort");
                else oKey.SetValue("ServerPort", m_oOldPort);
            }
        }
    }
}
