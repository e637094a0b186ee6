/*
 * Drives customization deployment through its service, the Customization class and the debug form,
 * on a folder tree under the temp folder. For the length of each test, the ServerPath, LocalPath
 * and ExePath settings point into that tree. The constructor builds server/Customizations/Forms
 * holding a Version.txt of "1.0" and a Forms.dll, plus an empty bin. Tests read the outcome from
 * local/Customizations/Forms/DeploymentStatus.txt. Dispose writes the old settings back in the
 * order they were read and deletes the tree. A last test runs KCRestartProcessManager on bin while
 * a mono program started from there is running.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.IO.MemoryMappedFiles;
using System.Windows.Forms;
using Galtarix.KCDeploymentService;
using Galtarix.RENLETEC.Configuration;
using Xunit;

namespace Galtarix.Tests.Monitoring
{
    /// <summary>
    /// 051's deployment of customizations, on a station of its own: the product's server path,
    /// local path and program folder point at a new temporary folder.
    /// </summary>
    public class DeploymentTests : IDisposable
    {
        /// <summary>
        /// The order matters: m_aoOld is filled and written back by the same index.
        /// </summary>
        private static readonly string[] Settings = { "ServerPath", "LocalPath", "ExePath" };
        /// <summary>
        /// Field initialisers run before the constructor body, so these are the values from before
        /// the constructor overwrites them.
        /// </summary>
        private readonly object[] m_aoOld = Array.ConvertAll(Settings, s => AscentInfo.GetRegistrySetting(s, null, false));
        /// <summary>
        /// "N" gives 32 hex digits without dashes, so each test instance gets a root of its own.
        /// </summary>
        private readonly string m_strRoot = Path.Combine(Path.GetTempPath(), "galtarix-deploy-" + Guid.NewGuid().ToString("N"));
        private readonly string m_strServer, m_strLocal, m_strBin;

        public DeploymentTests()
        {
            // The settings name root/server and root/local, and the tests expect deployment to
            // work in their Customizations subfolders.
            m_strServer = Path.Combine(m_strRoot, "server", "Customizations");
            m_strLocal = Path.Combine(m_strRoot, "local", "Customizations");
            m_strBin = Path.Combine(m_strRoot, "bin");
            // Only the server side is created; the local Forms folder and its status file appear
            // once a deployment writes them.
            Directory.CreateDirectory(Path.Combine(m_strServer, "Forms"));
            Directory.CreateDirectory(m_strBin);
            AscentInfo.SetRegistrySetting("ServerPath", Path.Combine(m_strRoot, "server"), false);
            AscentInfo.SetRegistrySetting("LocalPath", Path.Combine(m_strRoot, "local"), false);
            AscentInfo.SetRegistrySetting("ExePath", m_strBin, false);
            // Version.txt is what the scans compare; moving its write time alone is enough to make
            // a deployment needed again.
            File.WriteAllText(Path.Combine(m_strServer, "Forms", "Version.txt"), "1.0");
            File.WriteAllText(Path.Combine(m_strServer, "Forms", "Forms.dll"), "forms 1.0");
        }

        public void Dispose()
        {
            for (int i = 0; i < Settings.Length; i++)
                AscentInfo.SetRegistrySetting(Settings[i], m_aoOld[i], false);
            // Deletes recursively, taking the marker file, the log and both sides of the
            // deployment with it.
            Directory.Delete(m_strRoot, true);
        }

        /// <summary>
        /// Exposes the protected OnStart and OnStop; `new` hides Stop, so the test calls OnStop
        /// directly instead of going through a service controller.
        /// </summary>
        private class Service : KCDeploymentService.KCDeploymentService
        {
            public void Start() { OnStart(new string[0]); }
            public new void Stop() { OnStop(); }
        }

        /// <summary>
        /// Writes the registration step as a shell script that leaves a marker file in the root and
        /// exits with the given code. chmod runs to completion so the script can be executed before
        /// any deploy starts.
        /// </summary>
        private void WriteRegistration(int nExitCode)
        {
            string strScript = Path.Combine(m_strServer, "Forms", "Registration.cmd");
            File.WriteAllText(strScript, "#!/bin/sh\necho registered > \"" + Path.Combine(m_strRoot, "registered") + "\"\nexit " + nExitCode + "\n");
            Process.Start("chmod", "+x \"" + strScript + "\"").WaitForExit();
        }

        /// <summary>
        /// Returns null while no deployment has written a status.
        /// </summary>
        private string Status()
        {
            string strStatus = Path.Combine(m_strLocal, "Forms", "DeploymentStatus.txt");
            return File.Exists(strStatus) ? File.ReadAllText(strStatus) : null;
        }

        /// <summary>
        /// Builds a Customization for Forms from bin, the server Forms folder and the local Forms
        /// folder. A startup scan (bStartup true) is the one expected to take up deployments left
        /// pending or failed.
        /// </summary>
        private Customization Scan(bool bStartup)
        {
            Customization oCustomization = new Customization(m_strBin, Path.Combine(m_strServer, "Forms"), Path.Combine(m_strLocal, "Forms"), "Forms");
            oCustomization.GetCustomizationData(bStartup);
            return oCustomization;
        }

        [Fact]
        public void TheServiceDeploysANewCustomizationAtTheTimeOfTheTimeFile_RunningItsRegistration()
        {
            WriteRegistration(0);
            // Sets the time two seconds ahead as HH:mm:ss; at 10:15:30, for example, it writes
            // "10:15:32".
            File.WriteAllText(Path.Combine(m_strServer, "DeploymentTime.txt"), DateTime.Now.AddSeconds(2).ToString("HH:mm:ss"));
            Service oService = new Service();
            oService.Start();
            try
            {
                // The start's scan takes up only unfinished deployments; the next poll, 10 seconds
                // on, finds the check time passed.
                for (DateTime dtmEnd = DateTime.Now.AddSeconds(25); Status() != "3" && DateTime.Now < dtmEnd; )
                    System.Threading.Thread.Sleep(200);
            }
            finally
            {
                // Stopping in finally shuts the service down even when the wait throws.
                oService.Stop();
            }
            Assert.Equal("3", Status());
            // Only the customization's payload reaches bin; Version.txt and Registration.cmd stay
            // on the server.
            Assert.Equal(new[] { "Forms.dll" }, Array.ConvertAll(Directory.GetFiles(m_strBin), Path.GetFileName));
            Assert.Equal("forms 1.0", File.ReadAllText(Path.Combine(m_strBin, "Forms.dll")));
            Assert.True(File.Exists(Path.Combine(m_strRoot, "registered")));
            // The server keeps a log named after the station, and each line ends with the
            // tab-separated name, version and message.
            Assert.EndsWith("\tForms\t1.0\tDeployment completed." + Environment.NewLine, File.ReadAllText(Path.Combine(m_strServer, AscentInfo.StationID + ".log")));
        }

        [Fact]
        public void AFileInUseLeavesItPendingReboot_WhichTheStartupScanTakesUp_ButNotADeployedOneUntilItsVersionChanges()
        {
            // bin holds different content from the server's Forms.dll, so a normal scan sees a
            // deployment is needed.
            File.WriteAllText(Path.Combine(m_strBin, "Forms.dll"), "forms 0.9");
            Customization oCustomization = Scan(false);
            Assert.True(oCustomization.NeedsDeployment);
            // The read-only mapping keeps Forms.dll in use, so Deploy returns false, the status
            // becomes "2" and the old content stays.
            using (MemoryMappedFile oMapped = MemoryMappedFile.CreateFromFile(Path.Combine(m_strBin, "Forms.dll"), FileMode.Open, null, 0, MemoryMappedFileAccess.Read))
            using (oMapped.CreateViewAccessor(0, 0, MemoryMappedFileAccess.Read))
                Assert.False(oCustomization.Deploy());
            Assert.Equal("2", Status());
            Assert.Equal("forms 0.9", File.ReadAllText(Path.Combine(m_strBin, "Forms.dll")));

            // With the mapping released, the startup scan takes up the pending deployment and
            // completes it, with status "3".
            oCustomization = Scan(true);
            Assert.True(oCustomization.NeedsDeployment);
            Assert.True(oCustomization.Deploy());
            Assert.Equal("3", Status());
            Assert.Equal("forms 1.0", File.ReadAllText(Path.Combine(m_strBin, "Forms.dll")));

            // Once deployed, neither kind of scan wants it again until Version.txt changes.
            Assert.False(Scan(true).NeedsDeployment);
            Assert.False(Scan(false).NeedsDeployment);
            // Moving the write time forward a minute, with the content unchanged, is enough; that
            // scan also sets the status back to "0".
            File.SetLastWriteTime(Path.Combine(m_strServer, "Forms", "Version.txt"), DateTime.Now.AddMinutes(1));
            Assert.True(Scan(false).NeedsDeployment);
            Assert.Equal("0", Status());
        }

        [Fact]
        public void ARegistrationEndingWithAnErrorFailsTheDeployment_WhichTheStartupScanTakesUpAgain()
        {
            // An exit code of 3 makes Deploy throw RegistrationScriptError, with the code in
            // parentheses in the message. The status becomes "4", and a startup scan wants to
            // deploy again.
            WriteRegistration(3);
            Customization oCustomization = Scan(false);
            KCDeployServiceException oError = Assert.Throws<KCDeployServiceException>(() => oCustomization.Deploy());
            Assert.Equal(KCDeployExceptionEnum.RegistrationScriptError, oError.ErrorCode);
            Assert.Equal("Registration Utility returned a script error. (3)", oError.Message);
            Assert.Equal("4", Status());
            Assert.True(Scan(true).NeedsDeployment);
        }

        [Fact]
        public void TheDebugWindowShowsTheTimeFileAndTheNextCheck_AndForceDeployMakesTheCheckDue()
        {
            using (KCDeploymentServiceTestForm oForm = new KCDeploymentServiceTestForm())
            {
                oForm.Show();
                // Dialogs.Find looks the controls up by name on the shown form.
                Label oTimeFile = Dialogs.Find<Label>(oForm, "lblTimeFileStatus"), oNext = Dialogs.Find<Label>(oForm, "lblNextUpdateTime");
                Dialogs.Find<Button>(oForm, "btnStart").PerformClick();
                // Before any time file exists, the labels read "Not present" and "Never".
                Assert.Equal("Not present|Never", oTimeFile.Text + "|" + oNext.Text);

                // The expected next check is today at 23:59, or tomorrow's if that has passed; run
                // at 23:59:30, the test expects the next day's 23:59.
                DateTime dtmCheck = DateTime.Today.AddHours(23).AddMinutes(59);
                File.WriteAllText(Path.Combine(m_strServer, "DeploymentTime.txt"), "23:59");
                // Pumps messages and refreshes for up to 5 seconds until the service has seen the
                // time file.
                for (DateTime dtmEnd = DateTime.Now.AddSeconds(5); oTimeFile.Text != "Present" && DateTime.Now < dtmEnd; )
                {
                    Application.DoEvents();
                    Dialogs.Find<Button>(oForm, "btnRefresh").PerformClick();
                }
                Assert.Equal("Present|" + (dtmCheck < DateTime.Now ? dtmCheck.AddDays(1) : dtmCheck), oTimeFile.Text + "|" + oNext.Text);

                // Forcing a deployment brings the next check to now, which is why the test asserts
                // it falls within the last 5 seconds.
                Dialogs.Find<Button>(oForm, "btnTriggerDeployment").PerformClick();
                Dialogs.Find<Button>(oForm, "btnRefresh").PerformClick();
                Assert.InRange(DateTime.Parse(oNext.Text), DateTime.Now.AddSeconds(-5), DateTime.Now);

                Dialogs.Find<Button>(oForm, "btnStop").PerformClick();
                // After the service stops, both labels are cleared.
                Assert.Equal("|", oTimeFile.Text + "|" + oNext.Text);
            }
        }

        /// <summary>
        /// The product's programs lie two folders above the test's base directory.
        /// </summary>
        private static readonly string Bin = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", ".."));

        /// <summary>Runs KCRestart /InUse on the folder: its exit code and output.</summary>
        private static string InUse(string strFolder)
        {
            // MONO_IOMAP=all lets Mono resolve the Windows-style paths the program uses.
            ProcessStartInfo oStart = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "KCRestartProcessManager.exe") + "\" /InUse /Target: \"" + strFolder + "\"")
            { UseShellExecute = false, RedirectStandardOutput = true };
            oStart.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process oProcess = Process.Start(oStart))
            {
                string strOutput = oProcess.StandardOutput.ReadToEnd();
                oProcess.WaitForExit();
                // Returns the exit code and the output joined by a colon, for example "1:"
                // followed by the report.
                return oProcess.ExitCode + ":" + strOutput;
            }
        }

        [Fact]
        public void KCRestartFindsAMonoProgramRunningFromAFileOfItsTarget()
        {
            // The copy puts the running program's file inside the target folder.
            File.Copy(Path.Combine(Bin, "ReSpawn.exe"), Path.Combine(m_strBin, "ReSpawn.exe"));
            using (Process oProgram = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(m_strBin, "ReSpawn.exe") + "\" 30 true") { UseShellExecute = false }))
            {
                // Reads the Linux /proc maps of the process, for up to 10 seconds, until a path in
                // bin appears.
                for (DateTime dtmEnd = DateTime.Now.AddSeconds(10); !File.ReadAllText("/proc/" + oProgram.Id + "/maps").Contains(m_strBin) && DateTime.Now < dtmEnd; )
                    System.Threading.Thread.Sleep(100);   // until mono has mapped the program
                string strOutput = InUse(m_strBin);
                // Killing before the assertions keeps the program from outliving a failed check.
                oProgram.Kill();
                // Exit code 1 and a count of one process are expected for the single running copy.
                Assert.StartsWith("1:", strOutput);
                Assert.Contains("Files in use by 1 processes or services.", strOutput);
            }
        }
    }
}
