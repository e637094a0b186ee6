/*
 * Tests drive the installation finaliser in two ways. One runs it as a separate mono process whose
 * machine registry is a folder tree written by Set. The other invokes its private Main in this
 * process while a timer closes each modal form and records its texts. The constructor fills the
 * folder registry with the server, local and program paths and a service HTTP port, and also
 * points this process's LocalPath and licence client port at values of its own. The explicit
 * Dispose restores or deletes those two values before the public Dispose runs. Each test writes
 * AppInit.ini, runs the program, and then checks the database, config files, the ini and the
 * dialogs.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;
using Galtarix.DorvolinDb;
using Galtarix.RENLETEC.Configuration;
using Galtarix.Tests.AcisRemote;
using Galtarix.Tests.Data;
using Galtarix.Tests.Licensing;
using Microsoft.Win32;
using Xunit;

namespace Galtarix.Tests.Installation
{
    /// <summary>
    /// AppInit.exe (012), the installation's finaliser, on a server path of its own. A silent run is
    /// the program itself with a machine registry of its own (its services in the folder beside
    /// it); a run with dialogs runs its Main here, which closes them and keeps their texts.
    /// </summary>
    public class AppInitTests : DataTest, IDisposable
    {
        /// <summary>
        /// Product key in the child's registry folder; Set stores it lower-cased.
        /// </summary>
        private const string cm_strProduct = @"Software\Galtarix Image Products\Ascent Capture\3.0";
        /// <summary>
        /// A fixed site GUID, so a test can compare it with what the finaliser writes into
        /// SiteInfo.
        /// </summary>
        private const string cm_strSiteGuid = "{0A1B2C3D-0000-4E5F-8A9B-0C1D2E3F4A5B}";
        /// <summary>
        /// Two folders above the test assembly's base directory; AppInit.exe and InstallUtil.exe
        /// are taken from here.
        /// </summary>
        private static readonly string Bin = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", ".."));
        private readonly string m_strRegistry;
        private readonly string m_strIni;
        /// <summary>
        /// CreateSubKey opens the key and creates it if absent, so GetValue gives null when no port
        /// was set, and Dispose then deletes the value instead of restoring it.
        /// </summary>
        private readonly object m_oLicencePort = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Galtarix\SALicClient").GetValue("ServerPort");
        private readonly object m_oLocalPath = AscentInfo.GetRegistrySetting("LocalPath", null, false);

        public AppInitTests()
        {
            // Server comes from the DataTest base, so every test has a registry and ini of its own
            // under its own server path.
            m_strRegistry = Path.Combine(Server, "registry");
            m_strIni = Path.Combine(Server, "Config", "AppInit.ini");
            Set(cm_strProduct, "ServerPath", Server);
            Set(cm_strProduct, "LocalPath", Server);
            Set(cm_strProduct, "ExePath", Bin);
            // The port is stored as an int, so Set types it int in values.xml.
            Set(@"Software\Galtarix Image Products\Ascent Capture Service", "HttpPort", CentralSite.FreePort());
            // The same for a run here, in this process's registry, whose licence server is on a port of its own.
            AscentInfo.SetRegistrySetting("LocalPath", Server, false);
            Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Galtarix\SALicClient").SetValue("ServerPort", CentralSite.FreePort());
        }

        void IDisposable.Dispose()
        {
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Galtarix\SALicClient"))
            {
                // DeleteValue with false ignores a value that is already missing.
                if (m_oLicencePort == null) oKey.DeleteValue("ServerPort", false);
                else oKey.SetValue("ServerPort", m_oLicencePort);
            }
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(AscentInfo.AscentHKLM))
            {
                if (m_oLocalPath == null) oKey.DeleteValue("LocalPath", false);
                else oKey.SetValue("LocalPath", m_oLocalPath);
            }
            // The public Dispose runs only after both registry values are back.
            Dispose();
        }

        // Mono keeps a key as a folder (its path in lower case) holding values.xml.
        private void Set(string strKey, string strName, object oValue)
        {
            // For example the key Software\A\B becomes LocalMachine/software/a/b/values.xml under
            // the registry folder.
            string strFile = Path.Combine(m_strRegistry, "LocalMachine", strKey.Replace('\\', '/').ToLowerInvariant(), "values.xml");
            Directory.CreateDirectory(Path.GetDirectoryName(strFile));
            // Loading the existing file first lets several values share one key; each call appends
            // a value element.
            XElement oValues = File.Exists(strFile) ? XElement.Load(strFile) : new XElement("values");
            // Only an int is typed int, and any other object, such as a path string, is written as
            // string through its text.
            oValues.Add(new XElement("value", new XAttribute("name", strName), new XAttribute("type", oValue is int ? "int" : "string"), oValue));
            File.WriteAllText(strFile, oValues.ToString());
        }

        /// <summary>Runs bin/AppInit.exe with this test's registry; its exit code.</summary>
        private int RunAppInit()
        {
            // UseShellExecute must be false for EnvironmentVariables to reach the child process.
            ProcessStartInfo oStart = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "AppInit.exe") + "\"") { UseShellExecute = false };
            // Points the child's Mono registry at this test's folder tree, so the real machine
            // registry is left alone.
            oStart.EnvironmentVariables["MONO_REGISTRY_PATH"] = m_strRegistry;
            // Lets Windows-style paths, with backslashes and any letter case, resolve on Mono's
            // file system.
            oStart.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process oProcess = Process.Start(oStart))
            {
                oProcess.WaitForExit();
                // The exit code is read only after the child has ended.
                return oProcess.ExitCode;
            }
        }

        /// <summary>
        /// Runs AppInit's Main here; the texts of the dialogs it showed ("caption|message|details"),
        /// then the message of an exception that ended it.
        /// </summary>
        private static List<string> RunAppInitHere(params string[] astrArgs)
        {
            List<string> oDialogs = new List<string>();
            using (System.Windows.Forms.Timer oTimer = new System.Windows.Forms.Timer { Interval = 50 })
            {
                oTimer.Tick += delegate
                {
                    // One modal form is handled per tick; if none is open, the tick does nothing.
                    Form oForm = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal);
                    if (oForm == null) return;
                    // Message is read from every dialog by reflection, and ErrorMessage only where
                    // the form's type has it, giving caption|message or caption|message|details.
                    PropertyInfo oDetails = oForm.GetType().GetProperty("ErrorMessage");
                    oDialogs.Add(oForm.Text + "|" + oForm.GetType().GetProperty("Message").GetValue(oForm) +
                                 (oDetails == null ? "" : "|" + oDetails.GetValue(oForm)));
                    // Closing the form returns from its ShowDialog, so Main goes on to its next
                    // step.
                    oForm.Close();
                };
                oTimer.Start();
                try
                {
                    // Main is private, static and takes the argument array; it is found by
                    // assembly-qualified type name, so the AppInit assembly must load in this
                    // process.
                    Type.GetType("Galtarix.Installation.AppInit, AppInit").GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static)
                        .Invoke(null, new object[] { astrArgs });
                }
                catch (TargetInvocationException e)
                {
                    // Reflection wraps what Main throws; the inner message goes last, after the
                    // dialog texts.
                    oDialogs.Add(e.InnerException.Message);
                }
            }
            return oDialogs;
        }

        private void WriteIni(string strIni)
        {
            // The ini gets CRLF line ends, which the checks for [Results] lines later rely on.
            File.WriteAllText(m_strIni, strIni.Replace("\n", "\r\n"));
        }

        private string SiteInfo()
        {
            // Single throws unless SiteInfo has exactly one row; the columns come back joined as
            // SiteID|SiteName|SiteGUID, as the tests compare.
            return Rows(OpenSystem(), "SELECT SiteID, SiteName, SiteGUID FROM SiteInfo", "SiteID", "SiteName", "SiteGUID").Single();
        }

        private int ServiceProcess()
        {
            // The lock file in the service's folder holds the process ID of the started service.
            string strLock = Path.Combine(Server, "services", "Ascent Capture Service", "lock");
            for (DateTime dtmEnd = DateTime.Now.AddSeconds(10); !File.Exists(strLock) && DateTime.Now < dtmEnd; )
                Thread.Sleep(100);   // the service starts in the background
            // Gives 0 when no lock file appeared within ten seconds.
            return File.Exists(strLock) ? int.Parse(File.ReadAllText(strLock).Trim()) : 0;
        }

        [Fact]
        public void ASilentUpgradeInitialisesTheDatabaseWritesTheVersionsLaunchesTheProgramAndDeletesTheIni()
        {
            WriteIni("[Main]\nSilent=True\nUpgrade=True\nInstallType=Server\n" +
                     "[DBUtil]\nSiteName=Test Site\nSiteID=7\nSiteGUID=" + cm_strSiteGuid + "\n" +
                     "[Upgrade]\nPreviousVersion=9.0\nUseBatchCatMth=Yes\nSqlServerBackupFile=backup.bak\n" +
                     "[LaunchApp]\nLaunchExe=/bin/touch\nLaunchExeArgs=\"" + Path.Combine(Server, "launched") + "\"\n");
            // Its port is written into the child's registry so the child reaches this licence
            // server.
            using (TestLicenceServer oLicence = new TestLicenceServer(false))
            {
                Set(@"SOFTWARE\Galtarix\SALicClient", "ServerPort", oLicence.Port);
                Assert.Equal(0, RunAppInit());
            }

            // A fully successful run deletes the ini.
            Assert.False(File.Exists(m_strIni));
            Assert.Equal("7|Test Site|" + cm_strSiteGuid, SiteInfo());
            XElement oConfig = XElement.Load(Path.Combine(Server, "Config", "DorvolinDb.xml"));
            // The expected value is major.minor of the file version, then 9.0, then 1 for
            // UseBatchCatMth=Yes, then the backup file name.
            Assert.Equal(AscentInfo.FileVersionMajor + "." + AscentInfo.FileVersionMinor + "|9.0|1|backup.bak",
                         string.Join("|", new[] { "CurrentVersion", "PreviousVersion", "UseBatchCatMth", "SqlServerBackupFile" }.Select(e => (string)oConfig.Element(e))));
            // The launched program is not waited for, so the test polls for up to ten seconds for
            // the file that /bin/touch creates.
            for (DateTime dtmEnd = DateTime.Now.AddSeconds(10); !File.Exists(Path.Combine(Server, "launched")) && DateTime.Now < dtmEnd; )
                Thread.Sleep(100);
            Assert.True(File.Exists(Path.Combine(Server, "launched")));
        }

        [Fact]
        public void AWorkstationSkipsLicenceAndDatabase_InstallsAndStartsTheServicesUpToTheFirstWithoutUser()
        {
            // Read before the run, so the check after it shows that the workstation left SiteInfo
            // as it was.
            string strSiteInfo = SiteInfo();
            // There are no Service2 entries, so Service3, whose install command is /bin/false, is
            // never reached.
            WriteIni("[Main]\nSilent=True\nInstallType=Workstation\n" +
                     "[DBUtil]\nSiteID=7\n" +
                     "[Services]\nService1User=LocalSystem\nService1Name=Ascent Capture Service\n" +
                     "Service1Install=" + Path.Combine(Bin, "InstallUtil.exe") + "\nService1InstallArgs=ACSvc.exe\n" +
                     "Service3User=LocalSystem\nService3Name=Never\nService3Install=/bin/false\n");
            Assert.Equal(0, RunAppInit());   // no licence server: its step would wait for one
            int nService = ServiceProcess();
            try
            {
                Assert.NotEqual(0, nService);
                // ObjectName holds the account the service was installed under.
                Assert.Equal("LocalSystem", File.ReadAllText(Path.Combine(Server, "services", "Ascent Capture Service", "ObjectName")));
                Assert.Equal(strSiteInfo, SiteInfo());
                Assert.False(File.Exists(Path.Combine(Server, "Config", "DorvolinDb.xml")));
                // No error log for the current month means no step logged a failure.
                Assert.False(File.Exists(Path.Combine(Server, "Logs", "ERR_" + DateTime.Now.ToString("yyMM") + ".txt")));
            }
            finally
            {
                // The started service is killed even when an assertion fails, so it does not
                // outlive the test.
                if (nService != 0)
                    Process.GetProcessById(nService).Kill();
            }
        }

        [Fact]
        public void ARemoteSiteIsActivatedAtItsCentralSiteAndACIRsaAsksThereForItsActivation()
        {
            using (CentralSite oSite = new CentralSite())
            using (new TestLicenceServer())
            {
                WriteIni("[Main]\nSilent=True\nRemoteSite=True\n[DBUtil]\nSiteID=7\n[RSA]\nRSAUrl=" + oSite.Url + "\n");
                Assert.Equal(0, RunAppInit());

                // The row stored as primary central site must carry this site's SiteGUID and
                // SiteName together with the central site's URL.
                Assert.Equal(Rows(OpenSystem(), "SELECT * FROM SiteInfo", "SiteGUID", "SiteName").Single() + "|" + oSite.Url,
                             Rows(OpenSystem(), "SELECT * FROM AcisCentralSite WHERE IsPrimary = 1", "SiteGUID", "SiteName", "SiteURL").Single());
                // ACIRsa runs on its own: the central site asks the licence server for its activation, which is refused.
                string strLog = Path.Combine(Server, "Logs", "ERR_" + DateTime.Now.ToString("yyMM") + ".txt");
                // Finds the first log line that has ACIRsa as a tab-separated field; gives null
                // while the log is missing or has no such line.
                Func<string> fnLogged = () => File.Exists(strLog) ? File.ReadAllLines(strLog).FirstOrDefault(l => l.Contains("\tACIRsa\t")) : null;
                // Polls for up to thirty seconds, since ACIRsa runs in the background.
                for (DateTime dtmEnd = DateTime.Now.AddSeconds(30); fnLogged() == null && DateTime.Now < dtmEnd; )
                    Thread.Sleep(200);
                Assert.Contains("Not licensed.", fnLogged());
            }
        }

        [Fact]
        public void FailedStepsAreReportedAndKeepTheIni_ALaterRunSkipsWhatItsResultsSayIsDone()
        {
            // In this process's registry, as DataTest set it: the server path, the program folder of ./start.
            WriteIni("[Main]\nUpgrade=True\n[DBUtil]\nSiteName=Test Site\nSiteID=seven\n");
            List<string> oDialogs;
            using (new TestLicenceServer())
                oDialogs = RunAppInitHere();
            // The dialogs come in step order: licence prompt, activation failure, then database
            // failure. SiteID=seven is not a number, and in the second run 7 initialises the
            // database.
            Assert.Equal(3, oDialogs.Count);
            Assert.EndsWith("Software Licensing|" + AscentInfo.GetRegistrySettingString("AppTitle", "", false) +
                            " needs an activated software license. Activate it in the License Utility, which opens next.", oDialogs[0]);
            Assert.Contains("License Activation Failed|", oDialogs[1]);
            Assert.EndsWith("|The licence was not activated: no licence can be activated here.", oDialogs[1]);
            Assert.Contains("Database Initialization Failed|", oDialogs[2]);
            // Nothing was recorded as done, so the ini has no [Results] section yet.
            Assert.DoesNotContain("[Results]", File.ReadAllText(m_strIni));

            // A program to launch that is not there ends the run before the ini is deleted.
            WriteIni("[Main]\nUpgrade=True\n[DBUtil]\nSiteName=Test Site\nSiteID=7\n[Results]\nLicenseActivated=True\n" +
                     "[LaunchApp]\nLaunchExe=" + Path.Combine(Server, "missing") + "\n");
            oDialogs = RunAppInitHere();   // no licence server: the licence step is skipped
            // The GUID that follows is generated, so only the first 11 characters, 7|Test Site,
            // are compared.
            Assert.Equal("7|Test Site", SiteInfo().Substring(0, 11));
            Assert.Equal(2, oDialogs.Count);
            // The release script failure is the first entry, and its details name the AscRelSc.inf
            // file under ExePath.
            Assert.EndsWith("Release Script Registration Failed|One or more release scripts could not be registered.|" +
                            AscentInfo.ExePath + "\\AscRelSc.inf: no release script is here to register." + Environment.NewLine, oDialogs[0]);
            // Results keep LicenseActivated from before and add DBInitialized, in the CRLF form
            // WriteIni uses.
            Assert.Contains("[Results]\r\nLicenseActivated=True\r\nDBInitialized=True\r\n", File.ReadAllText(m_strIni));
        }

        [Fact]
        public void ARemoteSiteIsRemindedToActivateItsLicenceAtTheCentralSite()
        {
            WriteIni("[Main]\nRemoteSite=True\n[DBUtil]\nSiteID=seven\n");
            List<string> oDialogs = RunAppInitHere();   // no licence server: the licence utility is not run
            // A remote site gets its reminder even though no licence server runs, and the bad
            // SiteID still fails the database step.
            Assert.Equal(2, oDialogs.Count);
            Assert.Contains("Remote Site License|", oDialogs[0]);
            Assert.Contains("Database Initialization Failed|", oDialogs[1]);
        }

        [Fact]
        public void ThePromptSaysTheInstallationIsNotFinalized()
        {
            string strTitle = AscentInfo.GetRegistrySettingString("AppTitle", "", false);
            // With -appinitprompt, this single prompt is the only dialog; both its caption and its
            // text use AppTitle from the registry.
            Assert.Equal(new[] { strTitle + " - Installation Not Finalized|The installation of " + strTitle +
                                 " has not been finalized. An administrator must start the program once to finish it." },
                         RunAppInitHere("-appinitprompt"));
        }
    }
}
