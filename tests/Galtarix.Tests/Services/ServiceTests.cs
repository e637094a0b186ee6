/*
 * Tests the capture service's component handling. Components are registered in the registry under
 * the service key, and the classes they name live in this test assembly. ComponentTest records
 * each product key it registers and restores ExePath, and its Dispose runs before DataTest's.
 * ServiceControllerTests cover lookup, enabling and the requirements text through
 * ACServiceController and ServiceInfoItem. EnableServiceFormTests drive the modal dialog from
 * WinForms timers that fire inside ShowDialog's message loop. InstallationTests run the bin
 * programs as Mono processes against a registry folder under the test's server path, and
 * SiteMonitorServiceTests start the site monitor against a local licence server.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using Galtarix.ACIS.Remote;
using Galtarix.ACService;
using Galtarix.ACService.Installation;
using Galtarix.ACService.Utility;
using Galtarix.Capture.SiteMonitorService;
using Galtarix.RENLETEC.Configuration;
using Galtarix.Tests.AcisRemote;
using Galtarix.Tests.Data;
using Galtarix.Tests.Licensing;
using Microsoft.Win32;
using Xunit;

namespace Galtarix.Tests.Services
{
    /// <summary>A capture service component as a vendor writes one.</summary>
    public class TestComponent : IAscentCaptureService, IServiceInfo
    {
        /// <summary>
        /// Virtual so that OtherComponent can report a different key and display name while keeping
        /// this class's resources.
        /// </summary>
        public virtual string Key { get { return @"GaltarixTests\Component"; } }
        public virtual string DisplayName { get { return "Test Component"; } }
        public string Protocol { get { return "tcp"; } }
        public string[] Dependencies { get { return new string[0]; } }
        public bool RequiredLogonUser { get { return false; } }
        public long HelpID { get { return 1; } }
        public RequiredResource[] RequiredResources
        {
            // ServiceControllerTests expect these two resources to be listed as "Images (read)"
            // and "Batches (read and write)".
            get { return new[] { new RequiredResource("Images", AccessTypeEnum.ReadOnly), new RequiredResource("Batches", AccessTypeEnum.ReadWrite) }; }
        }
        public string[] ValidateErrorResources() { return new string[0]; }
        public string[] ValidateWarningResources() { return new string[0]; }
    }

    /// <summary>
    /// Implements no service interface. Registering it makes FindServiceComponent throw an error
    /// that names IAscentCaptureService.
    /// </summary>
    public class NotAComponent
    {
    }

    /// <summary>
    /// Registered under a second product, GaltarixTests2, so ComponentTest.Dispose has two product
    /// subtrees to remove.
    /// </summary>
    public class OtherComponent : TestComponent
    {
        public override string Key { get { return @"GaltarixTests2\Other"; } }
        public override string DisplayName { get { return "Other Component"; } }
    }

    /// <summary>
    /// Components registered under the capture service's key of this process's registry, loaded
    /// from the tests' folder (ExePath); the shared configuration under a server path of its own.
    /// </summary>
    public abstract class ComponentTest : DataTest, IDisposable
    {
        protected const string ServiceKey = @"Software\Galtarix Image Products\Ascent Capture Service";
        /// <summary>
        /// Read by a field initializer before the constructor body replaces ExePath. Dispose writes
        /// it back, or deletes the value when there was none.
        /// </summary>
        private readonly object m_oExePath = AscentInfo.GetRegistrySetting("ExePath", null, false);
        /// <summary>
        /// Holds the first segment of every registered key. Dispose deletes each such subtree once
        /// because of Distinct, even if Register ran several times for one product.
        /// </summary>
        private readonly List<string> m_oProducts = new List<string>();

        protected ComponentTest()
        {
            // ExePath is set to the folder holding Galtarix.Tests.dll, where the registered
            // "Assembly Name" is looked up. TrimEnd removes the trailing '/' that BaseDirectory
            // carries.
            AscentInfo.SetRegistrySetting("ExePath", AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/'), false);
            // Creates the service key up front so that Dispose's OpenSubKey returns a key even
            // when a test registered nothing.
            Registry.LocalMachine.CreateSubKey(ServiceKey).Close();
        }

        /// <summary>
        /// Calling it again for the same key overwrites the values. The first
        /// ServiceControllerTests test swaps the class name this way.
        /// </summary>
        protected void Register(string strKey, string strClass, int nEnabled, string strProtocol = "TCP")
        {
            m_oProducts.Add(strKey.Split('\\')[0]);
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(ServiceKey + "\\" + strKey))
            {
                oKey.SetValue("Assembly Name", "Galtarix.Tests.dll");
                oKey.SetValue("Class", strClass);
                oKey.SetValue("Enabled", nEnabled);
                oKey.SetValue("Protocol", strProtocol);
            }
        }

        /// <summary>
        /// Returns the raw registry value. Register wrote an int, which comes back as an int, so
        /// the tests compare it with 1 or 0.
        /// </summary>
        protected static object Enabled(string strKey)
        {
            using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(ServiceKey + "\\" + strKey))
                return oKey.GetValue("Enabled");
        }

        /// <summary>
        /// Hides DataTest.Dispose with new. Because ComponentTest lists IDisposable again, xUnit's
        /// Dispose call reaches this method, which cleans up the registry first and then calls the
        /// base.
        /// </summary>
        public new void Dispose()
        {
            using (RegistryKey oRoot = Registry.LocalMachine.OpenSubKey(ServiceKey, true))
                foreach (string strProduct in m_oProducts.Distinct())
                    oRoot.DeleteSubKeyTree(strProduct, false);
            using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(AscentInfo.AscentHKLM, true))
            {
                if (m_oExePath == null) oKey.DeleteValue("ExePath", false);
                else oKey.SetValue("ExePath", m_oExePath);
            }
            base.Dispose();
        }
    }

    public class ServiceControllerTests : ComponentTest
    {
        [Fact]
        public void ComponentIsFoundByKeyInAnyCase_WithThePortOfItsProtocol_AndARegistrationThatIsNoComponentIsRefused()
        {
            Register(@"GaltarixTests\Component", typeof(TestComponent).FullName, 1);
            ACServiceController oController = new ACServiceController();

            // The key is given in different case from the registration and still found. The
            // component's tcp protocol gives it the controller's TcpPort.
            ServiceInfoItem oItem = oController.FindServiceComponent(@"galtarixTESTS\component", false);
            Assert.Equal("Test Component", oItem.ServiceInfo.DisplayName);
            Assert.Equal(oController.TcpPort, oItem.Port);
            Assert.True(oController.IsServiceComponentEnabled(@"GaltarixTests\Component"));
            // A key that was never registered raises InvalidServiceKeyException rather than
            // returning null.
            Assert.Throws<InvalidServiceKeyException>(() => oController.FindServiceComponent(@"GaltarixTests\Missing", true));

            Register(@"GaltarixTests\Component", "Galtarix.Tests.NoSuchClass", 1);
            // An unloadable class name is reported with the name in the exception message.
            Assert.Contains("Galtarix.Tests.NoSuchClass", Assert.Throws<InvalidServiceComponentException>(() => oController.FindServiceComponent(@"GaltarixTests\Component", true)).Message);
            Register(@"GaltarixTests\Component", typeof(NotAComponent).FullName, 1);
            Assert.Contains("IAscentCaptureService", Assert.Throws<InvalidServiceComponentException>(() => oController.FindServiceComponent(@"GaltarixTests\Component", true)).Message);
            // The registration says Enabled = 1, yet the component is reported disabled because
            // its class is not a service component.
            Assert.False(oController.IsServiceComponentEnabled(@"GaltarixTests\Component"));
        }

        [Fact]
        public void EnablingWritesTheFlagAndThisHostsEntry_DisablingRemovesOnlyThisHostsEntry()
        {
            Register(@"GaltarixTests\Component", typeof(TestComponent).FullName, 0);
            // Seeds ACConfig.xml with another host's entry for the same key. The asserts below
            // show that Update touches only this computer's entry.
            WriteACConfig(@"<ACConfig><Services><GaltarixTests><Service Key='GaltarixTests\Component' Host='OTHERHOST' Protocol='tcp' Port='1' /></GaltarixTests></Services></ACConfig>");
            // Built directly with port 3581 rather than found through the controller, so the port
            // written to ACConfig is known in advance.
            ServiceInfoItem oItem = new ServiceInfoItem(new TestComponent(), true, "TCP", "3581");

            oItem.Update(true);
            Assert.Equal(1, Enabled(@"GaltarixTests\Component"));
            // This host's entry is appended after the existing one, with the protocol written in
            // lower case.
            Assert.Equal(new[] { "OTHERHOST|tcp|1", SystemInformation.ComputerName + "|tcp|3581" }, Entries());

            oItem.Enabled = false;
            oItem.Update(true);
            Assert.Equal(0, Enabled(@"GaltarixTests\Component"));
            Assert.Equal(new[] { "OTHERHOST|tcp|1" }, Entries());
        }

        /// <summary>
        /// Flattens every Service element in document order into "Host|Protocol|Port", so one array
        /// comparison checks both the entries and their order.
        /// </summary>
        private string[] Entries()
        {
            return XElement.Load(Path.Combine(Server, "Config", "ACConfig.xml")).Descendants("Service")
                .Select(e => e.Attribute("Host").Value + "|" + e.Attribute("Protocol").Value + "|" + e.Attribute("Port").Value).ToArray();
        }

        [Fact]
        public void RequirementsListTheComponentsResourcesThenThoseOfTheOtherEnabledComponents()
        {
            // The component itself is disabled and OtherComponent is enabled. Only the enabled
            // other component is expected in the second section of the text.
            Register(@"GaltarixTests\Component", typeof(TestComponent).FullName, 0);
            Register(@"GaltarixTests2\Other", typeof(OtherComponent).FullName, 1);
            ACServiceController oController = new ACServiceController();
            ServiceInfoItem oItem = oController.FindServiceComponent(@"GaltarixTests\Component", true);

            // FormatRequirementsBuffer is a private instance method, so it is reached by
            // reflection on a new InstSvc.
            string strText = (string)typeof(InstSvc).GetMethod("FormatRequirementsBuffer", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(new InstSvc(), new object[] { oController, oItem });
            Assert.StartsWith("Test Component\r\n\tImages (read)\r\n\tBatches (read and write)\r\n\r\n" +
                "The service also runs these enabled components besides Test Component; the account needs their resources too:\r\n\r\n", strText);
            // OtherComponent inherits TestComponent's resources, so its block repeats the same two
            // lines under its own display name.
            Assert.Contains("\r\nOther Component\r\n\tImages (read)\r\n\tBatches (read and write)\r\n\r\n", strText);
        }
    }

    public class AcisCfgTests : ComponentTest
    {
        private const string cm_strAciKey = ServiceKey + @"\ACIS\ACI Service";

        [Fact]
        public void RegistersTheAciServiceDisabled_AndLeavesAnExistingRegistrationAlone()
        {
            // The key is this test's while it runs; one that was there comes back afterwards.
            RegistryKey oOld = Registry.LocalMachine.OpenSubKey(cm_strAciKey);
            // Copies every value of an existing ACI key so the finally block can rebuild it. The
            // values are read before the key is deleted on the next line.
            Dictionary<string, object> oSaved = oOld == null ? null : oOld.GetValueNames().ToDictionary(n => n, n => oOld.GetValue(n));
            Registry.LocalMachine.DeleteSubKeyTree(cm_strAciKey, false);
            // The assembly-qualified name makes Type.GetType load the AcisCfg assembly. The method
            // is private and static, so Invoke takes null for both the target and the arguments.
            MethodInfo oCreate = Type.GetType("Galtarix.ACIS.AcisCfg.AcisCfgApp, Galtarix.ACIS.AcisCfg")
                .GetMethod("CreateACIServiceKeys", BindingFlags.NonPublic | BindingFlags.Static);
            try
            {
                oCreate.Invoke(null, null);
                using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(cm_strAciKey, true))
                {
                    // A fresh registration is expected to be ACISrvc.dll, class
                    // Galtarix.ACIS.ACIService.ACIServiceImpl, disabled (0) and using http.
                    Assert.Equal("ACISrvc.dll|Galtarix.ACIS.ACIService.ACIServiceImpl|0|http", string.Join("|",
                        new[] { "Assembly Name", "Class", "Enabled", "Protocol" }.Select(n => oKey.GetValue(n))));
                    oKey.SetValue("Enabled", 1);
                }
                // Runs again after Enabled was set to 1. The value must stay 1, which shows that
                // an existing registration is left as it is.
                oCreate.Invoke(null, null);
                Assert.Equal(1, Enabled(@"ACIS\ACI Service"));
            }
            finally
            {
                // If no ACI key existed before, the whole ACIS product key made by the test is
                // removed. Otherwise only the ACI key is removed, and its saved values are written
                // back.
                Registry.LocalMachine.DeleteSubKeyTree(oSaved == null ? ServiceKey + @"\ACIS" : cm_strAciKey, false);
                if (oSaved != null)
                    using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(cm_strAciKey))
                        foreach (KeyValuePair<string, object> oValue in oSaved)
                            oKey.SetValue(oValue.Key, oValue.Value);
            }
        }
    }

    public class EnableServiceFormTests
    {
        [Fact]
        public void OkHandsTheAccountToTheHandler_TheDomainBeingThisComputer_ThenConfirms()
        {
            System.Net.NetworkCredential oGiven = null;
            using (Dialogs oDialogs = new Dialogs())
            using (EnableServiceForm frm = new EnableServiceForm("Test Component"))
            using (Timer tmr = new Timer { Interval = 200 })
            {
                // The timer ticks on the UI thread inside ShowDialog's message loop. It stops
                // itself first so that the steps run only once.
                frm.EnableServiceHandler = c => oGiven = c;
                tmr.Tick += delegate
                {
                    tmr.Stop();
                    Dialogs.Find<RadioButton>(frm, "optUserAccount").Checked = true;
                    Dialogs.Find<TextBox>(frm, "txtUserName").Text = "svc";
                    Dialogs.Find<TextBox>(frm, "txtPassword").Text = "secret";
                    Dialogs.Find<Button>(frm, "cmdOK").PerformClick();
                };
                tmr.Start();
                Assert.Equal(DialogResult.OK, frm.ShowDialog());
                Assert.Equal(new[] { "Test Component is enabled." }, oDialogs.Messages);
                // No domain was typed, so the handler is expected to receive the computer name as
                // the domain.
                Assert.Equal("svc|secret|" + SystemInformation.ComputerName, oGiven.UserName + "|" + oGiven.Password + "|" + oGiven.Domain);
            }
        }

        [Fact]
        public void AccountWithoutNameOrWithTheShownPasswordForAnotherUserIsRefused_AndAFailureShowsItsHeading()
        {
            List<string> oHeadings = new List<string>();
            int nCalls = 0;
            bool bStillOpen = false;
            using (Dialogs oDialogs = new Dialogs())
            using (EnableServiceForm frm = new EnableServiceForm("Test Component"))
            using (Timer tmrSteps = new Timer { Interval = 200 })
            using (Timer tmrResult = new Timer { Interval = 50 })
            {
                // The service's current account, as InstSvc gives it: its password is not known.
                frm.Credential = new System.Net.NetworkCredential("svc", ACServiceController.cm_strDummyPassword, "HOST");
                // Counts calls and throws with an empty first list and one message in the second.
                // The heading asserted below is the warnings one.
                frm.EnableServiceHandler = c => { nCalls++; throw new EnableServiceException(new string[0], new[] { "Images is missing" }); };
                // Polls every 50 ms for the result form opened by the failing OK click, records
                // its heading and closes it. That lets PerformClick return and the steps continue.
                tmrResult.Tick += delegate
                {
                    ResourceMessageForm oResult = Application.OpenForms.OfType<ResourceMessageForm>().FirstOrDefault();
                    if (oResult == null) return;
                    oHeadings.Add(Dialogs.Find<Label>(oResult, "lblHeading").Text);
                    oResult.Close();
                };
                tmrSteps.Tick += delegate
                {
                    tmrSteps.Stop();
                    TextBox txtUser = Dialogs.Find<TextBox>(frm, "txtUserName");
                    Button cmdOK = Dialogs.Find<Button>(frm, "cmdOK");
                    // An empty user name is refused with a message, before the handler is ever
                    // called.
                    txtUser.Text = "";
                    cmdOK.PerformClick();
                    // The user is changed from svc, but the password box still holds what the form
                    // showed for svc. The test expects this to be refused with the password
                    // message, and the handler is not called.
                    txtUser.Text = "other";
                    cmdOK.PerformClick();
                    Dialogs.Find<TextBox>(frm, "txtPassword").Text = "pw";
                    // Only this third click reaches the handler, which is why nCalls is expected
                    // to be 1.
                    cmdOK.PerformClick();
                    bStillOpen = frm.Visible;   // a failure leaves the dialog open
                    frm.Close();
                };
                tmrResult.Start();
                tmrSteps.Start();
                frm.ShowDialog();
                Assert.Equal(new[] { "Enter the user name of the account.", "Enter the password of the account." }, oDialogs.Messages.Take(2));
                Assert.Equal(1, nCalls);
                Assert.True(bStillOpen);
                Assert.Equal(new[] { "The service component reported warnings:" }, oHeadings);
            }
        }
    }

    /// <summary>
    /// The programs of bin/ as processes on an installation of their own: a registry whose product
    /// key points at the test's server path, and beside it the service database of the service
    /// control manager's stand-in.
    /// </summary>
    public class InstallationTests : DataTest
    {
        /// <summary>
        /// Both are const, so ComponentKey may use ServiceKeyName even though it is declared on the
        /// next line.
        /// </summary>
        private const string ComponentKey = ServiceKeyName + @"\ACIS\ACI Service";
        private const string ServiceKeyName = @"Software\Galtarix Image Products\Ascent Capture Service";
        /// <summary>
        /// Goes two folders up from the test output folder to reach the bin folder that holds the
        /// programs under test.
        /// </summary>
        private static readonly string Bin = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", ".."));
        private readonly MonoRegistryFolder m_oMachine;
        private string m_strOutput;

        public InstallationTests()
        {
            // The registry folder sits under Server, so it is deleted with the rest of the test's
            // data.
            m_oMachine = new MonoRegistryFolder(Path.Combine(Server, "registry"));
            m_oMachine.Set(@"Software\Galtarix Image Products\Ascent Capture\3.0", "ServerPath", Server);
            m_oMachine.Set(@"Software\Galtarix Image Products\Ascent Capture\3.0", "LocalPath", Path.Combine(Server, "local"));
            // ExePath is set to Bin, so the programs look for their components and tools in bin.
            m_oMachine.Set(@"Software\Galtarix Image Products\Ascent Capture\3.0", "ExePath", Bin);
        }

        /// <summary>Runs bin/&lt;program&gt;.exe; its exit code as the system keeps it (the low byte).</summary>
        private int Run(string strProgram, params string[] astrArgs)
        {
            ProcessStartInfo oStart = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, strProgram + ".exe") + "\" " +
                string.Join(" ", astrArgs.Select(a => "\"" + a + "\"")))
            { UseShellExecute = false, RedirectStandardOutput = true };
            // MONO_REGISTRY_PATH points the child process's registry at this test's folder.
            // MONO_IOMAP=all lets the Windows-style paths the programs use resolve on a
            // case-sensitive file system.
            oStart.EnvironmentVariables["MONO_REGISTRY_PATH"] = m_oMachine.Folder;
            oStart.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process oProcess = Process.Start(oStart))
            {
                // The output is read before waiting so that a full pipe cannot block the child. It
                // is kept in m_strOutput for asserts after the process has ended.
                m_strOutput = oProcess.StandardOutput.ReadToEnd();
                oProcess.WaitForExit();
                return oProcess.ExitCode;
            }
        }

        /// <summary>The process id of the capture service's mono-service while it runs, else 0.</summary>
        private int ServiceProcess()
        {
            // The services folder under Server is where the installed service is kept. Each
            // service has its own folder there with a lock file while it runs.
            string strLock = Path.Combine(Server, "services", "Ascent Capture Service", "lock");
            int nPid;   // mono-service makes the file, then writes its id
            if (!File.Exists(strLock) || !int.TryParse(File.ReadAllText(strLock).Trim(), out nPid)) return 0;
            // The PID counts only if /proc still holds that process. A lock file left behind by a
            // dead process therefore gives 0, as do a missing file or an unparsable PID.
            return Directory.Exists("/proc/" + nPid) ? nPid : 0;
        }

        [Fact]
        public void InstSvcEnablesTheAciServiceAndStartsTheService_RestartsIt_AndAcisCfgDisablesIt()
        {
            // As 003 registers the component; the service's remoting port is a free one.
            m_oMachine.Set(ServiceKeyName, "HttpPort", CentralSite.FreePort().ToString());
            m_oMachine.Set(ComponentKey, "Assembly Name", "ACISrvc.dll");
            m_oMachine.Set(ComponentKey, "Class", "Galtarix.ACIS.ACIService.ACIServiceImpl");
            m_oMachine.Set(ComponentKey, "Enabled", 0);
            m_oMachine.Set(ComponentKey, "Protocol", "http");
            Assert.Equal(0, Run("InstallUtil", Path.Combine(Bin, "ACSvc.exe")));
            try
            {
                Assert.Equal(0, Run("InstSvc", "/k", @"ACIS\ACI Service", "/s"));   // validated by the running service
                Assert.Equal("1", m_oMachine.Get(ComponentKey, "Enabled"));
                // Single requires exactly one Service entry, the ACI component on this host.
                XElement oEntry = XElement.Load(Path.Combine(Server, "Config", "ACConfig.xml")).Descendants("Service").Single();
                Assert.Equal(@"ACIS\ACI Service|http|" + m_oMachine.Get(ServiceKeyName, "HttpPort"), oEntry.Attribute("Key").Value + "|" + oEntry.Attribute("Protocol").Value + "|" + oEntry.Attribute("Port").Value);
                int nService = ServiceProcess();
                Assert.NotEqual(0, nService);
                // The service has started the component: the central site answers at its port.
                Assert.True(new ACINetworkClient().ValidateURL("http://localhost:" + m_oMachine.Get(ServiceKeyName, "HttpPort") + "/acis"));

                // /r restarts the service. The new process shows up asynchronously, so the loop
                // waits up to 10 s for a PID to appear.
                Assert.Equal(0, Run("InstSvc", "/r"));
                for (DateTime dtmEnd = DateTime.Now.AddSeconds(10); ServiceProcess() == 0 && DateTime.Now < dtmEnd; )
                    System.Threading.Thread.Sleep(100);   // the service starts in the background
                Assert.NotEqual(0, ServiceProcess());
                // A different PID proves the service was really restarted, not just left running.
                Assert.NotEqual(nService, ServiceProcess());
                // Waits up to 10 s for the old process to disappear, so that the in-use check
                // below sees only the running service.
                for (DateTime dtmEnd = DateTime.Now.AddSeconds(10); Directory.Exists("/proc/" + nService) && DateTime.Now < dtmEnd; )
                    System.Threading.Thread.Sleep(100);   // the stopped service's process may still be ending

                // KCRestart finds the service's process by the program file it runs.
                string strErrorLog = Path.Combine(Server, "inuse.txt");
                // Exit code 1 means the target program is in use. The error log is expected to
                // name the service that runs it.
                Assert.Equal(1, Run("KCRestartProcessManager", "/InUse", "/Target:" + Path.Combine(Bin, "ACSvc.exe"), "/ErrorLog:" + strErrorLog));
                Assert.Equal("Ascent Capture Service", File.ReadAllText(strErrorLog).Trim());

                // The last component disabled, the service is stopped and uninstalled (InstallUtil
                // of bin/, as Mono's framework folder has none).
                Assert.Equal(0, Run("Galtarix.ACIS.AcisCfg", "/d", "/s"));
                // AcisCfg /d /s is expected to clear the flag, remove the ACConfig entry, stop the
                // service and delete its service folder, which means it was uninstalled.
                Assert.Equal("0", m_oMachine.Get(ComponentKey, "Enabled"));
                Assert.Empty(XElement.Load(Path.Combine(Server, "Config", "ACConfig.xml")).Descendants("Service"));
                Assert.Equal(0, ServiceProcess());
                Assert.False(Directory.Exists(Path.Combine(Server, "services", "Ascent Capture Service")));
            }
            finally
            {
                // Kills a service left running by a failed assert, so it does not keep the port or
                // the server folder busy after the test.
                if (ServiceProcess() != 0)
                    Process.GetProcessById(ServiceProcess()).Kill();
            }
        }

        [Fact]
        public void SiteMonitorInstallsUnattended_EnteringItsServiceWithTheAccountGiven_AndTheMissingLicenceLogged()
        {
            // Disposed before the asserts: only the install needs the licence server. The port is
            // handed to the licence client through the SALicClient registry value.
            using (TestLicenceServer oServer = new TestLicenceServer(false))
            {
                m_oMachine.Set(@"SOFTWARE\Galtarix\SALicClient", "ServerPort", oServer.Port.ToString());
                Assert.Equal(0, Run("InstallUtil", "/unattended", @"/username=CORP\svc", "/password=pw", Path.Combine(Bin, "Galtarix.Capture.SiteMonitorService.exe")));
            }
            // The install still exits 0. The missing Enterprise licence only appears as the first
            // line of the captured output.
            Assert.StartsWith("No Enterprise license is available for Galtarix Capture Site Monitor Service.", m_strOutput);
            // Its ServiceInstaller has entered the service, with the account given.
            string strService = Path.Combine(Server, "services", "GaltarixSiteMonitor");
            // Each property of the entered service is a file in its folder. StartType 2 is the
            // automatic start type.
            Assert.Equal(new[] { "Galtarix Capture Site Monitor Service", @"CORP\svc", "2", Path.Combine(Bin, "Galtarix.Capture.SiteMonitorService.exe") },
                new[] { "DisplayName", "ObjectName", "StartType", "ImagePath" }.Select(f => File.ReadAllText(Path.Combine(strService, f))));
            Assert.Equal(0, Run("InstallUtil", "/u", Path.Combine(Bin, "Galtarix.Capture.SiteMonitorService.exe")));
            Assert.False(Directory.Exists(strService));
        }

        [Fact]
        public void ACRegAsmEntersTheComClassesWithTheirCodeBase_AndUnregisterRemovesThem()
        {
            string strCab = Path.Combine(Bin, "CabLibCom.dll"), strClsid = @"CLSID\{2993AE8B-E684-446B-A1C3-519C8F69A0E8}";
            Assert.Equal(0, Run("Galtarix.RENLETEC.ACRegAsm", strCab));
            // An empty value name reads a key's default value. "ClassesRoot" picks that hive in
            // the test's registry folder.
            Assert.Equal("{2993AE8B-E684-446B-A1C3-519C8F69A0E8}", m_oMachine.Get(@"CabLibCom.Cab\CLSID", "", "ClassesRoot"));
            Assert.Equal("CabLibCom.Cab", m_oMachine.Get(strClsid + @"\ProgId", "", "ClassesRoot"));
            // The CodeBase is expected to be the file URI of the DLL's path in bin.
            Assert.Equal(new Uri(strCab).AbsoluteUri, m_oMachine.Get(strClsid + @"\InprocServer32", "CodeBase", "ClassesRoot"));

            Assert.Equal(0, Run("Galtarix.RENLETEC.ACRegAsm", strCab, "/unregister"));
            // The registry folder keeps key names in lower case, so removal is checked by the
            // absence of those directories.
            Assert.False(Directory.Exists(Path.Combine(m_oMachine.Folder, "ClassesRoot", "cablibcom.cab")));
            Assert.False(Directory.Exists(Path.Combine(m_oMachine.Folder, "ClassesRoot", "clsid", "{2993ae8b-e684-446b-a1c3-519c8f69a0e8}")));
        }

        /// <summary>Whether gacutil lists the assembly in its GAC.</summary>
        private static bool InGac(string strName)
        {
            // Runs the system gacutil against the machine's real GAC, not the test's registry
            // folder.
            ProcessStartInfo oStart = new ProcessStartInfo("gacutil", "-l " + strName) { UseShellExecute = false, RedirectStandardOutput = true };
            using (Process oProcess = Process.Start(oStart))
                return oProcess.StandardOutput.ReadToEnd().Contains(strName + ", Version=");
        }

        [Fact]
        public void ACRegAsmInstallsAStrongNamedAssemblyIntoTheGacAndRemovesIt_AndLeavesGacutilsRefusalInStatus()
        {
            // Requires the assembly to be absent at the start, so the test does not remove an
            // installation it did not make.
            Assert.False(InGac("PdfSharp.Snippets"));
            try
            {
                Assert.Equal(0, Run("Galtarix.RENLETEC.ACRegAsm", Path.Combine(Bin, "PdfSharp.Snippets.dll"), "/gacutil"));
                Assert.True(InGac("PdfSharp.Snippets"));
                Assert.Equal(0, Run("Galtarix.RENLETEC.ACRegAsm", Path.Combine(Bin, "PdfSharp.Snippets.dll"), "/unregister", "/gacutil"));
                Assert.False(InGac("PdfSharp.Snippets"));
            }
            finally
            {
                // Runs even when an assert fails, and does nothing if the assembly is already
                // gone.
                Process.Start("gacutil", "-u PdfSharp.Snippets").WaitForExit();   // the machine's GAC as it was
            }

            // Exits 0 even though gacutil refuses an assembly without a strong name. The refusal
            // is recorded in the RegAsm Status value instead.
            Assert.Equal(0, Run("Galtarix.RENLETEC.ACRegAsm", Path.Combine(Bin, "CabLibCom.dll"), "/gacutil"));
            Assert.Contains("without a strong name", m_oMachine.Get(@"Software\Galtarix Image Products\Ascent Capture\3.0\Installation\RegAsm", "Status"));
        }
    }

    public class SiteMonitorServiceTests : IDisposable
    {
        /// <summary>
        /// A new licence server for each test, disposed in Dispose.
        /// </summary>
        private readonly TestLicenceServer m_oServer = new TestLicenceServer();

        private class Service : SiteMonitorService
        {
            /// <summary>
            /// OnStart is protected, so this subclass exposes it to call it directly without a
            /// service host.
            /// </summary>
            public void Start() { OnStart(new string[0]); }
        }

        public void Dispose()
        {
            m_oServer.Dispose();
        }

        [Fact]
        public void StartsIdle_PublishingNoSite_AsTheLicenceServerRefusesEnterprise()
        {
            Service oService = new Service();
            oService.Start();
            // The private captureSite field stays null, which is expected while the licence server
            // refuses Enterprise.
            Assert.Null(typeof(SiteMonitorService).GetField("captureSite", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(oService));
            Assert.False(ProjectInstaller.HasEnterpriseLicense());
        }
    }
}
