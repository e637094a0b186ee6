using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Xml.Linq;
using Galtarix.SAL.Server;
using Xunit;

namespace Galtarix.Tests.Monitoring
{
    /// <summary>069's COM facade over the WMI provider (its stand-in keeps what is published).</summary>
    public class WmiProviderComTests
    {
        [Fact]
        public void AQueuesStatisticsGoToItsPublishedRecord_TheQueueBeingTheIdCastUnchecked()
        {
            Capture.WmiProviderCOM.IApplication oApplication = new Capture.WmiProviderCOM.InstrumentationProvider().PublishApplication(-1);
            oApplication.BatchesCompleted = 3;
            oApplication.ActiveBatchName = "March";
            Assert.Equal(4294967295u, oApplication.QueueId);
            Assert.Equal(3u, oApplication.BatchesCompleted);
            Assert.Equal("March", oApplication.ActiveBatchName);
        }
    }

    /// <summary>
    /// 068's installer of the SNMP extension agent, run by InstallUtil on a registry of its own.
    /// </summary>
    public class SnmpAgentInstallerTests : IDisposable
    {
        private const string AgentsKey = @"SYSTEM\CurrentControlSet\Services\SNMP\Parameters\ExtensionAgents";
        private const string ProductKey = @"Software\Galtarix Image Products\Ascent Capture\3.0";
        private static readonly string Bin = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", ".."));
        private readonly string m_strRegistry = Path.Combine(Path.GetTempPath(), "galtarix-snmp-" + Guid.NewGuid().ToString("N"));
        private string m_strOutput;

        public SnmpAgentInstallerTests()
        {
            Set(ProductKey, "ExePath", Bin);
        }

        public void Dispose()
        {
            Directory.Delete(m_strRegistry, true);
        }

        // Mono keeps a key as a folder (its path in lower case) holding values.xml.
        private string ValuesFile(string strKey)
        {
            return Path.Combine(m_strRegistry, "LocalMachine", strKey.Replace('\\', '/').ToLowerInvariant(), "values.xml");
        }

        private void Set(string strKey, string strName, string strValue)
        {
            string strFile = ValuesFile(strKey);
            Directory.CreateDirectory(Path.GetDirectoryName(strFile));
            XElement oValues = File.Exists(strFile) ? XElement.Load(strFile) : new XElement("values");
            oValues.Add(new XElement("value", new XAttribute("name", strName), new XAttribute("type", "string"), strValue));
            File.WriteAllText(strFile, oValues.ToString());
        }

        private string[] Values(string strKey)
        {
            return XElement.Load(ValuesFile(strKey)).Elements().Select(v => (string)v.Attribute("name") + "=" + v.Value).OrderBy(s => s).ToArray();
        }

        private int InstallUtil(params string[] astrArgs)
        {
            ProcessStartInfo oStart = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "InstallUtil.exe") + "\" " +
                string.Join(" ", astrArgs.Select(a => "\"" + a + "\"")) + " \"" + Path.Combine(Bin, "SnmpExtensionAgent.dll") + "\"")
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            oStart.EnvironmentVariables["MONO_REGISTRY_PATH"] = m_strRegistry;
            oStart.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process oProcess = Process.Start(oStart))
            {
                m_strOutput = oProcess.StandardOutput.ReadToEnd() + oProcess.StandardError.ReadToEnd();
                oProcess.WaitForExit();
                return oProcess.ExitCode;
            }
        }

        [Fact]
        public void EntersTheAgentAfterTheOthersWithItsPath_WarningOfTheLicence_UninstallRemovesBoth_AndWithoutSnmpFails()
        {
            Assert.Equal(1, InstallUtil("/unattended"));
            Assert.StartsWith("The SNMP service is not installed on this computer.", m_strOutput);
            Assert.DoesNotContain("Pathname", string.Join(" ", Values(ProductKey)));

            TcpListener oFree = new TcpListener(IPAddress.Loopback, 0);
            oFree.Start();
            SALicSvrOptions oOptions = new SALicSvrOptions { LegacyServerPort = ((IPEndPoint)oFree.LocalEndpoint).Port };
            oFree.Stop();
            Set(@"SOFTWARE\Galtarix\SALicClient", "ServerPort", oOptions.LegacyServerPort.ToString());
            // Three agents, their numbers not one after the other.
            Set(AgentsKey, "1", "a");
            Set(AgentsKey, "2", "b");
            Set(AgentsKey, "4", "c");
            using (new SALicServerHost(oOptions))
                Assert.Equal(0, InstallUtil("/unattended"));
            Assert.StartsWith("No Enterprise license is available for the SNMP extension agent.", m_strOutput);
            Assert.Equal(new[] { "1=a", "2=b", "4=c", "5=" + ProductKey }, Values(AgentsKey));
            Assert.Contains("Pathname=" + Bin + @"\SnmpExtensionAgent.dll", Values(ProductKey));

            Assert.Equal(0, InstallUtil("/u"));
            Assert.Equal(new[] { "1=a", "2=b", "4=c" }, Values(AgentsKey));
            Assert.DoesNotContain("Pathname", string.Join(" ", Values(ProductKey)));
        }
    }
}
