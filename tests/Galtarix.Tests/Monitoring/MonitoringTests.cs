/*
 * Tests the COM facade of the WMI provider in-process. They also test the SNMP extension agent's
 * installer, run by InstallUtil under mono as a child process whose machine registry is a
 * MonoRegistryFolder under the temp folder. The installer test seeds ExePath there, creates or
 * removes the ExtensionAgents key, and reads the results back through Values. Where the installer
 * checks for a licence, it gets a TestLicenceServer started without pointing this process's client
 * at it; the server's port is written into the child's registry instead.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Galtarix.Tests.Licensing;
using Xunit;

namespace Galtarix.Tests.Monitoring
{
    /// <summary>069's COM facade over the WMI provider (its stand-in keeps what is published).</summary>
    public class WmiProviderComTests
    {
        [Fact]
        public void AQueuesStatisticsGoToItsPublishedRecord_TheQueueBeingTheIdCastUnchecked()
        {
            // Publishing with -1 gives a QueueId of 4294967295, which is -1 (0xFFFFFFFF) read as
            // an unsigned 32-bit value.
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
        /// <summary>
        /// The SNMP service's list of extension agents, with each value named by a number.
        /// </summary>
        private const string AgentsKey = @"SYSTEM\CurrentControlSet\Services\SNMP\Parameters\ExtensionAgents";
        /// <summary>
        /// The installer is expected to add this key's path as an agent entry and to store Pathname
        /// here.
        /// </summary>
        private const string ProductKey = @"Software\Galtarix Image Products\Ascent Capture\3.0";
        private static readonly string Bin = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", ".."));
        /// <summary>
        /// Each test instance gets a registry folder of its own, which Dispose deletes.
        /// </summary>
        private readonly MonoRegistryFolder m_oMachine = new MonoRegistryFolder(Path.Combine(Path.GetTempPath(), "galtarix-snmp-" + Guid.NewGuid().ToString("N")));
        private string m_strOutput;

        public SnmpAgentInstallerTests()
        {
            // The installer is expected to build Pathname from this ExePath.
            m_oMachine.Set(ProductKey, "ExePath", Bin);
        }

        public void Dispose()
        {
            Directory.Delete(m_oMachine.Folder, true);
        }

        /// <summary>
        /// Quotes each argument and puts the agent assembly last. It keeps stdout followed by
        /// stderr in m_strOutput for the assertions and returns the exit code.
        /// </summary>
        private int InstallUtil(params string[] astrArgs)
        {
            ProcessStartInfo oStart = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "InstallUtil.exe") + "\" " +
                string.Join(" ", astrArgs.Select(a => "\"" + a + "\"")) + " \"" + Path.Combine(Bin, "SnmpExtensionAgent.dll") + "\"")
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            // MONO_REGISTRY_PATH makes the child read and write this folder as its registry.
            oStart.EnvironmentVariables["MONO_REGISTRY_PATH"] = m_oMachine.Folder;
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
            // Without an ExtensionAgents key, install exits with 1, reports the missing SNMP
            // service and writes no Pathname.
            Assert.Equal(1, InstallUtil("/unattended"));
            Assert.StartsWith("The SNMP service is not installed on this computer.", m_strOutput);
            Assert.DoesNotContain("Pathname", string.Join(" ", m_oMachine.Values(ProductKey)));

            // Three agents, their numbers not one after the other.
            m_oMachine.Set(AgentsKey, "1", "a");
            // With agents 1, 2 and 4, the new entry is expected as 5, one past the highest, not in
            // the gap at 3.
            m_oMachine.Set(AgentsKey, "2", "b");
            m_oMachine.Set(AgentsKey, "4", "c");
            // Passing false leaves this process's client setting alone; only the child's registry
            // gets the port.
            using (TestLicenceServer oServer = new TestLicenceServer(false))
            {
                m_oMachine.Set(@"SOFTWARE\Galtarix\SALicClient", "ServerPort", oServer.Port.ToString());
                Assert.Equal(0, InstallUtil("/unattended"));
            }
            // The test server's engine holds no licence, so install warns but still succeeds.
            Assert.StartsWith("No Enterprise license is available for the SNMP extension agent.", m_strOutput);
            // Values sorts its "name=value" strings, so the order here is by string.
            Assert.Equal(new[] { "1=a", "2=b", "4=c", "5=" + ProductKey }, m_oMachine.Values(AgentsKey));
            Assert.Contains("Pathname=" + Bin + @"\SnmpExtensionAgent.dll", m_oMachine.Values(ProductKey));

            // Uninstall removes only entry 5 and Pathname, leaving the other agents.
            Assert.Equal(0, InstallUtil("/u"));
            Assert.Equal(new[] { "1=a", "2=b", "4=c" }, m_oMachine.Values(AgentsKey));
            Assert.DoesNotContain("Pathname", string.Join(" ", m_oMachine.Values(ProductKey)));

            // With the SNMP service removed since, uninstall still removes the path.
            using (TestLicenceServer oServer = new TestLicenceServer(false))
            {
                m_oMachine.Set(@"SOFTWARE\Galtarix\SALicClient", "ServerPort", oServer.Port.ToString());
                Assert.Equal(0, InstallUtil("/unattended"));
            }
            // Deletes the agents key as Mono stores it on disk, a lower-case path with slashes.
            Directory.Delete(Path.Combine(m_oMachine.Folder, "LocalMachine", AgentsKey.Replace('\\', '/').ToLowerInvariant()), true);
            Assert.Equal(0, InstallUtil("/u"));
            Assert.DoesNotContain("Pathname", string.Join(" ", m_oMachine.Values(ProductKey)));
        }
    }
}
