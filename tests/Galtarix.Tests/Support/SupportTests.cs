/*
 * Integration tests for the command-line support tools, which run as separate mono processes, and
 * for the tray program, which runs in this process, checking what each prints, returns and leaves
 * behind. The abstract base builds a private installation per test: a registry folder passed to
 * the child through MONO_REGISTRY_PATH, a product key pointing at the test's server path, a local
 * folder and the program folder. Run starts a program against that registry, stores both output
 * streams in Output and Errors, and returns the exit code. Tests then read the registry folder,
 * files and system database to see the changes. Tests that expect a failure compare against an
 * error enum value cut to its low byte.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.Xml.Linq;
using Galtarix.ACDeployUtil;
using Galtarix.Tests.Data;
using Galtarix.Tests.Licensing;
using Xunit;
using ExceptionsEnum = Galtarix.ACDeployUtil.DorvolinACDeployUtilException.ExceptionsEnum;

namespace Galtarix.Tests.Support
{
    /// <summary>
    /// The support programs of bin/ run as processes on an installation of their own: a registry
    /// (MONO_REGISTRY_PATH) whose product key points at the test's server path, a local path and
    /// the program folder.
    /// </summary>
    public abstract class SupportTest : DataTest
    {
        protected const string ProductKey = @"Software\Galtarix Image Products\Ascent Capture\3.0";
        /// <summary>
        /// Program folder two levels above the test assembly's folder; it is written as ExePath so
        /// the tools find their installation there, and Run starts programs from it.
        /// </summary>
        protected static readonly string Bin = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", ".."));
        protected readonly string Local;
        protected readonly MonoRegistryFolder Machine;
        /// <summary>
        /// Output and Errors hold the text of the latest Run call only; each call overwrites both.
        /// </summary>
        protected string Output, Errors;

        protected SupportTest()
        {
            // Server comes from the base class, whose constructor has run before this one; the
            // local folder and the registry folder both live under it, so each test has an
            // installation of its own.
            Local = Path.Combine(Server, "local");
            Machine = new MonoRegistryFolder(Path.Combine(Server, "registry"));
            Directory.CreateDirectory(Local);
            // These four values make a standalone setup with station OLDSTATION; tests overwrite
            // single values before Run to stage other setups.
            Machine.Set(ProductKey, "ServerPath", Server);
            Machine.Set(ProductKey, "LocalPath", Local);
            Machine.Set(ProductKey, "ExePath", Bin);
            Machine.Set(ProductKey, "StationID", "OLDSTATION");
        }

        /// <summary>Runs bin/&lt;program&gt;.exe; its exit code as the system keeps it (the low byte).</summary>
        protected int Run(string strProgram, params string[] astrArgs)
        {
            // The program runs under mono with its path in double quotes and each argument in
            // single quotes, so each value stays one argument; UseShellExecute must be false for
            // the redirection and the environment variables below to take effect.
            ProcessStartInfo oStart = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, strProgram + ".exe") + "\" " +
                string.Join(" ", astrArgs.Select(a => "'" + a + "'")))
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            // The child reads and writes the test's registry folder, which lets a test both stage
            // values and check what the tool changed.
            oStart.EnvironmentVariables["MONO_REGISTRY_PATH"] = Machine.Folder;
            // MONO_IOMAP=all lets the child resolve Windows-style paths, with backslashes and any
            // letter case, on the local file system; the tools read and write such paths, as the
            // server retarget test shows.
            oStart.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process oProcess = Process.Start(oStart))
            {
                // Standard error is read asynchronously while standard output is read to its end
                // on this thread; reading one stream fully before starting the other could leave
                // the child blocked on a full pipe and hang the test.
                Task<string> oErrors = oProcess.StandardError.ReadToEndAsync();
                Output = oProcess.StandardOutput.ReadToEnd();
                Errors = oErrors.Result;
                // Waiting after both streams have ended makes sure the exit code is there before
                // it is read.
                oProcess.WaitForExit();
                return oProcess.ExitCode;
            }
        }
    }

    public class SysInfoTests : SupportTest
    {
        [Fact]
        public void ReportGivesEverySectionOnTheConsoleAndInTheLog()
        {
            using (TestLicenceServer oServer = new TestLicenceServer(false))
            {
                // The licence server lives only for this run: its port goes into the licence
                // client key so the tool connects to it and can report the connection.
                Machine.Set(@"SOFTWARE\Galtarix\SALicClient", "ServerPort", oServer.Port.ToString());
                Assert.Equal(0, Run("ACSysInfo"));
            }

            // Carriage returns are dropped before splitting, so lines compare the same whether the
            // tool ends them with CRLF or LF.
            string[] astrLines = Output.Replace("\r", "").Split('\n');
            int nLine = 0;
            foreach (string strExpected in new[] { "Network adapters", "lo", "Windows services", "Server\t\t", "Workstation\t",
                                                   "System components", "MDAC", ".NET runtime", "Galtarix Capture connections",
                                                   "The server path can be accessed.", "Connected to the license server.",
                                                   "Data providers", "Oracle data provider", "IBM.Data.DB2, Version=" })
            {
                while (nLine < astrLines.Length && !astrLines[nLine].StartsWith(strExpected)) nLine++;
                // Reaching the end means the prefix is missing or appears only before the previous
                // match; the whole output goes into the message.
                Assert.True(nLine < astrLines.Length, "missing or out of order: " + strExpected + "\n" + Output);
            }
            // The loopback adapter's line, found by its name followed by a space, must show TCP/IP
            // enabled.
            Assert.Contains("\tTCP/IP\tEnabled", astrLines.First(l => l.StartsWith("lo ")));
            // The log in the local folder's Logs must hold exactly the console text.
            Assert.Equal(Output, File.ReadAllText(Path.Combine(Local, "Logs", "ACSysInfo.log")));
        }
    }

    /// <summary>
    /// These tests call the tray program's entry point in this process, so its forms can be found
    /// in Application.OpenForms and its console output captured.
    /// </summary>
    public class SysTrayTests
    {
        /// <summary>
        /// Entry point of the assembly that holds FormSysTray; invoking it blocks until Main
        /// returns.
        /// </summary>
        private static readonly MethodInfo s_oMain = typeof(CustomDeploySysTray.FormSysTray).Assembly.EntryPoint;

        [Fact]
        public void BuiltInTextsShowInABalloonThatComesBackEachInterval()
        {
            ResourceManager oTexts = new ResourceManager("CustomDeploySysTray.Properties.Resources", s_oMain.DeclaringType.Assembly);
            int nBalloons = 0;
            bool bTrayShown = false;
            string strTitle = null, strText = null;
            DateTime dtmEnd = DateTime.Now.AddSeconds(15);
            // A Windows Forms timer ticks on the thread that pumps messages, so its ticks run
            // while the invoked Main runs on this same thread; that is why it is started before
            // the call.
            using (Timer oTimer = new Timer { Interval = 100 })
            {
                oTimer.Tick += delegate
                {
                    Form oTray = Application.OpenForms.OfType<CustomDeploySysTray.FormSysTray>().FirstOrDefault();
                    Form oBalloon = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "BalloonWindow");
                    // Ticks before the tray form exists do nothing, because closing the tray is
                    // what ends the run.
                    if (oTray == null)
                        return;
                    if (oBalloon != null)
                    {
                        // The tray form must stay hidden while balloons show; the or-assignment
                        // keeps any visible moment.
                        bTrayShown |= oTray.Visible;
                        // Title and text are read from the balloon's non-public fields; each
                        // balloon overwrites them, so the asserts check the last one.
                        strTitle = (string)oBalloon.GetType().GetField("title", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(oBalloon);
                        strText = (string)oBalloon.GetType().GetField("text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(oBalloon);
                        // Each balloon is closed before the next tick, so a count of two means it
                        // came back after the first was gone.
                        oBalloon.Close();
                        nBalloons++;
                    }
                    // Closing the tray after two balloons, or after the 15 second limit, ends
                    // Main; without the limit a program that never showed a balloon would keep the
                    // test running.
                    if (nBalloons == 2 || DateTime.Now > dtmEnd)
                        oTray.Close();
                };
                oTimer.Start();
                Assert.Equal(0, s_oMain.Invoke(null, new object[] { new[] { "-e", "-d:5000", "-i:500" } }));
            }
            Assert.Equal(2, nBalloons);
            Assert.False(bTrayShown);
            Assert.Equal(oTexts.GetString("BaloonTitle"), strTitle);
            Assert.Equal(oTexts.GetString("UpdateReadyText"), strText);
        }

        /// <summary>
        /// Runs the entry point with standard output sent to a buffer; the finally block restores
        /// the previous writer and fills strOutput even if Main throws.
        /// </summary>
        private static int Run(out string strOutput, params string[] astrArgs)
        {
            TextWriter oOut = Console.Out;
            StringWriter oWriter = new StringWriter();
            Console.SetOut(oWriter);
            try
            {
                return (int)s_oMain.Invoke(null, new object[] { astrArgs });
            }
            finally
            {
                Console.SetOut(oOut);
                strOutput = oWriter.ToString();
            }
        }

        [Fact]
        public void WithoutAllThreeTextsItPrintsTheUsageAndANotifierThatFailsPrintsWhy()
        {
            string strOutput;
            // The third text switch is -c, as the next call shows; with -x in its place one text
            // is missing, so the usage is printed and -2 returned.
            Assert.Equal(-2, Run(out strOutput, "-t:Hover", "/B:Text", "-x:Title"));
            Assert.StartsWith("Usage:", strOutput);

            // A tray icon's hover text holds at most 63 characters.
            Assert.Equal(-1, Run(out strOutput, "-t:" + new string('x', 64), "-b:Text", "-c:Title"));
            // The 64-character hover text makes the notifier fail with -1, and the printed reason
            // holds that length.
            Assert.Contains("64", strOutput);
        }
    }

    public class DeployUtilTests : SupportTest
    {
        private const string cm_strServerKey = @"Software\Galtarix Image Products\Ascent Capture Server";
        private const string cm_strLicenceKey = @"SOFTWARE\Galtarix\SALicClient";
        /// <summary>
        /// This computer's name, which the tool writes in place of the old host in configs and
        /// licence paths.
        /// </summary>
        private static readonly string s_strMachine = Environment.MachineName;

        private static int Code(ExceptionsEnum eError)
        {
            // Only the low byte of an exit code survives, so the enum value is cut the same way:
            // 300 would become 300 & 0xFF = 44.
            return (int)eError & 0xFF;
        }

        [Fact]
        public void WithoutArgumentsItShowsTheInstallationsCurrentValues()
        {
            // The database is closed before the tool starts, so the tool's process reads the new
            // site name and ID.
            OpenSystem("UPDATE SiteInfo SET SiteName = 'Lyon', SiteID = 12").Close();
            Assert.Equal(0, Run("Galtarix.ACDeployUtil"));
            Assert.Contains("standalone installation detected", Output);
            Assert.Contains("Site name:    Lyon", Output);
            Assert.Contains("Site ID:      12", Output);
            Assert.Contains("Station ID:   OLDSTATION", Output);
        }

        [Fact]
        public void StandaloneRetargetRenamesTheSiteRekeysItsQueuesAndEmptiesTheLocalFolder()
        {
            // The old host appears both in the instance name and in a service attribute;
            // afterwards both must name this computer, and the instance keeps its part after the
            // backslash.
            WriteACConfig(@"<ACConfig><StandardInstance>OLDHOST\INST1</StandardInstance><Service Key=""A"" Host=""OLDHOST"" /></ACConfig>");
            // The queue row copies the site's GUID, so the test can check that queues follow the
            // site to its new GUID.
            Galtarix.IKdoLib.KdoDatabase oDb = OpenSystem("INSERT INTO Queue (SiteGUID) SELECT SiteGUID FROM SiteInfo");
            string strOldGuid = Rows(oDb, "SELECT SiteGUID FROM SiteInfo", "SiteGUID").Single();
            oDb.Close();
            File.WriteAllText(Path.Combine(Local, "old.txt"), "");

            // Switches come with both '/' and '-' and in upper case, so both switch characters and
            // any name case must be accepted.
            Assert.Equal(0, Run("Galtarix.ACDeployUtil", "/sitename:Berlin", "-siteid:42", "/STATIONID:ST2"));

            Assert.Equal("ST2", Machine.Get(ProductKey, "StationID"));
            // A standalone retarget keeps the server path as it was.
            Assert.Equal(Server, Machine.Get(ProductKey, "ServerPath"));
            XElement oConfig = XElement.Load(Path.Combine(Server, "Config", "ACConfig.xml"));
            Assert.Equal(s_strMachine + @"\INST1", oConfig.Element("StandardInstance").Value);
            Assert.Equal(s_strMachine, (string)oConfig.Element("Service").Attribute("Host"));
            oDb = OpenSystem();
            // Rows joins the named columns with '|', so the single site row reads name|id|guid, as
            // in Berlin|42|{...}, and the braced GUID must be a new one.
            string strSite = Rows(oDb, "SELECT * FROM SiteInfo", "SiteName", "SiteID", "SiteGUID").Single();
            Assert.StartsWith("Berlin|42|{", strSite);
            Assert.DoesNotContain(strOldGuid, strSite);
            // The queue's GUID must equal the site's new GUID, the third field of the joined row.
            Assert.Equal(strSite.Split('|')[2], Rows(oDb, "SELECT SiteGUID FROM Queue", "SiteGUID").Single());
            oDb.Close();
            // Only these five entries may remain in the local folder, compared in ordinal order;
            // the stray old.txt is gone.
            Assert.Equal(new[] { "BatchDB", "Logs", "PubTypes", "Reserved", "Scripts" },
                         Directory.GetFileSystemEntries(Local).Select(Path.GetFileName).OrderBy(n => n, StringComparer.Ordinal));
            Assert.Contains("Site name:    Berlin", Output);
        }

        [Fact]
        public void ServerRetargetMovesItsPathsToTheNewServerPathAndThisComputer()
        {
            // Installer component values holding file paths; the tool rewrites those under the old
            // server share.
            const string cm_strComponents = @"Software\Microsoft\Windows\CurrentVersion\Installer\UserData\S-1-5-18\Components\0A1B2C";
            // Setting the server key marks this setup as a server, with both keys pointing at the
            // old share.
            Machine.Set(cm_strServerKey, "ServerPath", @"\\OLDHOST\CaptureSV");
            Machine.Set(ProductKey, "ServerPath", @"\\OLDHOST\CaptureSV");
            Machine.Set(cm_strComponents, "C1", @"\\OLDHOST\CaptureSV\Config\ACConfig.xml");
            Machine.Set(cm_strComponents, "C2", @"C:\Program Files\Galtarix\Bin\absdb.dll");
            // C3 spells the old share in lower case, so the prefix match must ignore case; C2 is a
            // local path and must stay as it is.
            Machine.Set(cm_strComponents, "C3", @"\\oldhost\capturesv\Bin\absdb.dll");
            Machine.Set(cm_strLicenceKey, "SharedLicenseServerFileUnc", @"\\OLDHOST\Licenses\lic.dat");
            string strNew = Path.Combine(Server, "new");
            // The new server path already holds the current station's mark, which the retarget
            // replaces by the new one.
            Directory.CreateDirectory(Path.Combine(strNew, "StationID"));
            File.WriteAllText(Path.Combine(strNew, "StationID", "OLDSTATION"), "");

            // A path that does not exist is refused with ServerPathNotAccessible, and the error
            // text names it.
            Assert.Equal(Code(ExceptionsEnum.ServerPathNotAccessible), Run("Galtarix.ACDeployUtil", "/serverpath:" + strNew + "x"));
            Assert.Contains(strNew + "x", Errors);

            Assert.Equal(0, Run("Galtarix.ACDeployUtil", "/serverpath:" + strNew, "/stationid:ST9", "/sitename:Paris", "/siteid:7"));
            // Only the old prefix is swapped: \\OLDHOST\CaptureSV\Config\ACConfig.xml becomes
            // strNew followed by the kept tail \Config\ACConfig.xml with its backslashes, while
            // strNew keeps the separators Path.Combine gave it.
            Assert.Equal(strNew + @"\Config\ACConfig.xml", Machine.Get(cm_strComponents, "C1"));
            Assert.Equal(@"C:\Program Files\Galtarix\Bin\absdb.dll", Machine.Get(cm_strComponents, "C2"));
            Assert.Equal(strNew + @"\Bin\absdb.dll", Machine.Get(cm_strComponents, "C3"));
            Assert.Equal(strNew, Machine.Get(ProductKey, "ServerPath"));
            Assert.Equal(strNew, Machine.Get(cm_strServerKey, "ServerPath"));
            Assert.Equal("ST9", Machine.Get(ProductKey, "StationID"));
            // The licence file's host becomes this computer's name; share and file name stay.
            Assert.Equal(@"\\" + s_strMachine + @"\Licenses\lic.dat", Machine.Get(cm_strLicenceKey, "SharedLicenseServerFileUnc"));
            // The new station's mark is the only file left in the StationID folder.
            Assert.Equal(new[] { "ST9" }, Directory.GetFiles(Path.Combine(strNew, "StationID")).Select(Path.GetFileName));

            // The tool now finds the site it wrote in the new server path's database.
            Assert.Equal(0, Run("Galtarix.ACDeployUtil"));
            Assert.Contains("Server path:  " + strNew, Output);
            Assert.Contains("Site name:    Paris", Output);
            Assert.Contains("Site ID:      7", Output);

            // A server path without a StationID folder gets one.
            string strFirst = Path.Combine(Server, "first");
            Directory.CreateDirectory(strFirst);
            Assert.Equal(0, Run("Galtarix.ACDeployUtil", "/serverpath:" + strFirst, "/stationid:ST1"));
            Assert.Equal(new[] { "ST1" }, Directory.GetFiles(Path.Combine(strFirst, "StationID")).Select(Path.GetFileName));
        }

        [Fact]
        public void WorkstationRetargetMovesItsStationMarkToTheNewServerPath()
        {
            // Without the server key this setup is a workstation whose server path is the old
            // share.
            Machine.Set(ProductKey, "ServerPath", @"\\OLDHOST\CaptureSV");
            Machine.Set(cm_strLicenceKey, "SharedLicenseServerFileUnc", @"\\OLDHOST\Licenses\lic.dat");
            string strStations = Path.Combine(Server, "StationID");
            Directory.CreateDirectory(strStations);
            File.WriteAllText(Path.Combine(strStations, "OLDSTATION"), "");
            // TAKEN is another station's mark, so asking for that ID must fail with
            // ExistingStationID.
            File.WriteAllText(Path.Combine(strStations, "TAKEN"), "");
            File.WriteAllText(Path.Combine(Local, "old.txt"), "");

            Assert.Equal(Code(ExceptionsEnum.ExistingStationID), Run("Galtarix.ACDeployUtil", "/serverpath:" + Server, "/stationid:TAKEN"));

            Assert.Equal(0, Run("Galtarix.ACDeployUtil", "/serverpath:" + Server, "/stationid:WS7", "/batchnotificationservername:BNHOST"));
            // OLDSTATION's mark gives way to WS7's, while the other station's mark stays.
            Assert.Equal(new[] { "TAKEN", "WS7" }, Directory.GetFiles(strStations).Select(Path.GetFileName).OrderBy(n => n, StringComparer.Ordinal));
            Assert.Equal(Server, Machine.Get(ProductKey, "ServerPath"));
            Assert.Equal("WS7", Machine.Get(ProductKey, "StationID"));
            // The batch notification server name goes to the product key's ServerName value.
            Assert.Equal("BNHOST", Machine.Get(ProductKey, "ServerName"));
            Assert.Equal(@"\\" + s_strMachine + @"\Licenses\lic.dat", Machine.Get(cm_strLicenceKey, "SharedLicenseServerFileUnc"));
            // As in the standalone case, stray files leave the local folder.
            Assert.False(File.Exists(Path.Combine(Local, "old.txt")));
            Assert.Contains("Batch notification server: BNHOST", Output);
        }

        [Fact]
        public void SwitchesOutsideTheirRulesEndWithTheirErrorAndChangeNothing()
        {
            // Each call must fail before changing anything; the last assert checks that the
            // station ID is still the constructor's.
            Assert.Equal(Code(ExceptionsEnum.InvalidValue), Run("Galtarix.ACDeployUtil", "sitename:Berlin"));      // no switch character
            Assert.Equal(Code(ExceptionsEnum.UnknownParameter), Run("Galtarix.ACDeployUtil", "/site-name:Berlin")); // a switch character inside the name
            Assert.Equal(Code(ExceptionsEnum.UnknownParameter), Run("Galtarix.ACDeployUtil", "/colour:red"));
            Assert.Equal(Code(ExceptionsEnum.UnknownParameter), Run("Galtarix.ACDeployUtil", "/s:1"));              // a flag with a value
            Assert.Contains("Unknown parameter: s:1", Errors);
            Assert.Equal(Code(ExceptionsEnum.InvalidValue), Run("Galtarix.ACDeployUtil", "/siteid:10000"));
            Assert.Equal(Code(ExceptionsEnum.InvalidValue), Run("Galtarix.ACDeployUtil", "/siteid:000"));
            Assert.Equal(Code(ExceptionsEnum.InvalidValue), Run("Galtarix.ACDeployUtil", "/sitename:" + new string('x', 33)));
            Assert.Equal(Code(ExceptionsEnum.InvalidValue), Run("Galtarix.ACDeployUtil", "/stationid:ST_2"));
            Assert.Contains("Invalid value: stationid", Errors);
            // On the constructor's standalone setup a server path is a switch this configuration
            // does not take.
            Assert.Equal(Code(ExceptionsEnum.InvalidParameterForConfiguration), Run("Galtarix.ACDeployUtil", "/serverpath:" + Server));
            Assert.Equal("OLDSTATION", Machine.Get(ProductKey, "StationID"));
        }

        [Fact]
        public void WithoutTheDatabaseLibraryInItsProgramFolderNoInstallationIsFound()
        {
            // With ExePath at the local folder, which has no database library, the tool finds no
            // installation, even for the help switch.
            Machine.Set(ProductKey, "ExePath", Local);
            Assert.Equal(Code(ExceptionsEnum.ACNotFound), Run("Galtarix.ACDeployUtil", "/?"));
            Assert.Contains("not installed", Errors);
        }
    }
}
