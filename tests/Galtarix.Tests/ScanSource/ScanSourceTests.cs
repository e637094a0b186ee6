/*
 * Tests the scan source plugin against a driver library copied into a temporary folder. The server
 * and local paths are static and shared by every test in the process. Each test instance points
 * the ServerPath and LocalPath settings at them and restores the old values in Dispose. A new GUID
 * source name for each instance keeps the profile folders of different tests apart. The
 * save-profile dialog is answered by a timer while ShowSaveProfileDialog blocks.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using Galtarix.AscentCapture.ScanSource;
using Galtarix.RENLETEC.Configuration;
using Galtarix.VrsInfo;
using Microsoft.Win32;
using Xunit;
using ScanSourcePlugin = Galtarix.AscentCapture.ScanSource.ScanSource;

namespace Galtarix.Tests.ScanSource
{
    /// <summary>
    /// 067's scan source as the Scan module uses it, with the scanner driver's stand-in installed.
    /// The plug-in reads the server and local paths once a process, so every test shares them and
    /// takes a source of its own.
    /// </summary>
    public class ScanSourceTests : IDisposable
    {
        /// <summary>
        /// The GUID makes the root unique for each process run; all paths below are built from it.
        /// </summary>
        private static readonly string sm_strRoot = Path.Combine(Path.GetTempPath(), "galtarix-scansource-" + Guid.NewGuid().ToString("N"));
        private static readonly string sm_strServer = Path.Combine(sm_strRoot, "server");
        private static readonly string sm_strLocal = Path.Combine(sm_strRoot, "local");
        private static readonly string sm_strDriver = Path.Combine(sm_strRoot, "VRS");
        /// <summary>
        /// Read before the constructor overwrites the setting, so Dispose can put the original
        /// back.
        /// </summary>
        private readonly object m_oServerPath = AscentInfo.GetRegistrySetting("ServerPath", null, false);
        private readonly object m_oLocalPath = AscentInfo.GetRegistrySetting("LocalPath", null, false);
        /// <summary>
        /// The name contains ':', which the profile folder names below encode as %3A.
        /// </summary>
        private readonly string m_strSource = "Flatbed: " + Guid.NewGuid().ToString("N");
        private readonly ScanSourcePlugin m_oSource;

        public ScanSourceTests()
        {
            // The driver's folder holds VRSInfo.dll (the driver's stand-in, version 5 or later).
            Directory.CreateDirectory(sm_strDriver);
            // Overwrite is true because every test's constructor copies the file again.
            File.Copy(typeof(VRSInfoClass).Assembly.Location, Path.Combine(sm_strDriver, "VRSInfo.dll"), true);
            AscentInfo.SetRegistrySetting("ServerPath", sm_strServer, false);
            AscentInfo.SetRegistrySetting("LocalPath", sm_strLocal, false);
            // Created only after the registry paths are set, so the plugin reads the temporary
            // ones.
            m_oSource = NewSource();
        }

        public void Dispose()
        {
            m_oSource.Dispose();
            AscentInfo.SetRegistrySetting("ServerPath", m_oServerPath, false);
            AscentInfo.SetRegistrySetting("LocalPath", m_oLocalPath, false);
        }

        private string LocalFolder
        {
            // The same %3A encoding appears in ProfileName, as the first test asserts.
            get { return Path.Combine(sm_strLocal, "ScannerProfiles", m_strSource.Replace(":", "%3A")); }
        }

        private string SharedFolder
        {
            get { return Path.Combine(sm_strServer, "SharedScannerProfiles", m_strSource.Replace(":", "%3A")); }
        }

        private ScanSourcePlugin NewSource()
        {
            ScanSourcePlugin oSource = new ScanSourcePlugin();
            oSource.SetVRSLocation(sm_strDriver);
            oSource.SourceName = m_strSource;
            // Starts on the default profile, which GetDefaultProfile returns for this source.
            oSource.ProfileName = oSource.GetDefaultProfile();
            return oSource;
        }

        /// <summary>Saves a profile as the Scan module does: the dialog, then its own settings file.</summary>
        private void SaveProfile(string strName)
        {
            // Polls every 50 ms; Stop prevents further ticks, and the using block disposes the
            // timer.
            using (Timer oTimer = new Timer { Interval = 50 })
            {
                oTimer.Tick += delegate
                {
                    Form oDialog = Application.OpenForms.Cast<Form>().FirstOrDefault(o => o.Name == "ProfileMgrForm" && o.Visible);
                    if (oDialog == null)
                        return;
                    oTimer.Stop();
                    Dialogs.Find<TextBox>(oDialog, "txtName").Text = strName;
                    Dialogs.Find<Button>(oDialog, "cmdOK").PerformClick();
                };
                oTimer.Start();
                // Blocks until the dialog closes; the tick fills in the name and clicks OK.
                Assert.True(m_oSource.ShowSaveProfileDialog());
            }
            // Writes the Scan module's own settings file at the profile path the plugin reports.
            File.WriteAllText(m_oSource.ScanProfilePath, "[Scan]");
        }

        [Fact]
        public void TheLastProfileIsChosenAgainNextTime()
        {
            m_oSource.ProfileName = "Letter: color";
            using (ScanSourcePlugin oNext = NewSource())
                Assert.Equal("Letter%3A color", oNext.ProfileName);
        }

        [Fact]
        public void SavedProfileGetsTheDriversSettingsWhichItThenLoads()
        {
            SaveProfile("Duplex");

            Assert.Equal("Duplex", m_oSource.ProfileName);
            Assert.True(m_oSource.ValidProfileFileExists());
            Assert.True(File.Exists(m_oSource.VRSProfilePath));
            // The driver settings need loading until SetVRSProfile loads them.
            Assert.True(m_oSource.VRSProfileNeedsToBeLoaded());
            Assert.True(m_oSource.SetVRSProfile());
            Assert.False(m_oSource.VRSProfileNeedsToBeLoaded());
        }

        [Fact]
        public void WithoutTheDriverAndItsSettingsTheProfileNeedsLoadingAndIsWrittenToThem()
        {
            // Removes the driver's keys in both hives; passing false means a missing key throws
            // nothing.
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\Galtarix\Condor", false);
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\Galtarix\Condor", false);
            // No SetVRSLocation is called, so this source runs without the driver folder.
            using (ScanSourcePlugin oSource = new ScanSourcePlugin { SourceName = m_strSource })
            {
                oSource.ProfileName = oSource.GetDefaultProfile();
                Assert.True(oSource.VRSProfileNeedsToBeLoaded());
                Assert.True(oSource.SetVRSProfile());
                // SetVRSProfile writes the active profile name into the current user's driver
                // settings.
                using (RegistryKey oKey = Registry.CurrentUser.OpenSubKey(@"Software\Galtarix\Condor\1.0\Settings"))
                    Assert.Equal(oSource.ProfileName, oKey.GetValue("Active profile name"));
            }
        }

        [Fact]
        public void SharedProfilesAreTakenByOtherStationsAndRevertedToAfterALocalChange()
        {
            SaveProfile("Duplex");
            // Before sharing, no shared profiles exist.
            Assert.False(m_oSource.SharedProfilesExist());

            Assert.True(m_oSource.SaveProfilesAsShared());
            Assert.True(File.Exists(Path.Combine(SharedFolder, "Duplex.ini")));
            Assert.Contains(SharedFolder, m_oSource.GetSharedProfileXMLString());
            Assert.True(m_oSource.SourceProfilesAreShared);

            // Another station, whose local copy is gone, gets the shared profiles.
            Directory.Delete(LocalFolder, true);
            using (ScanSourcePlugin oOther = NewSource())
            {
                Assert.True(oOther.SourceProfilesAreShared);
                Assert.True(File.Exists(Path.Combine(LocalFolder, "Duplex.ini")));
            }

            // The driver saves a profile: the source's profiles are local again until reverted.
            m_oSource.ConnectVRSProfileNotify();
            new VRSInfoClass().SaveVRSProfile(Path.Combine(LocalFolder, "Duplex"));
            m_oSource.DisconnectVRSProfileNotify();
            Assert.True(m_oSource.SourceIsModified);
            Assert.True(m_oSource.SpecifiedSourceIsModified(m_strSource));
            // The local file is removed, so its presence after the revert shows that it came from
            // the shared folder.
            File.Delete(Path.Combine(LocalFolder, "Duplex.ini"));

            Assert.True(m_oSource.RevertToSharedProfiles());
            Assert.True(m_oSource.SourceProfilesAreShared);
            Assert.False(m_oSource.SpecifiedSourceIsModified(m_strSource));
            Assert.True(File.Exists(Path.Combine(LocalFolder, "Duplex.ini")));
        }

        [Fact]
        public void UpdateFromRemoteTakesOnlyNewerProfileFolders()
        {
            SaveProfile("Duplex");
            m_oSource.SaveProfilesAsShared();
            string strFolder = Path.GetFileName(SharedFolder);
            string strUpload = Path.Combine(sm_strRoot, "upload-" + Guid.NewGuid().ToString("N"));
            // With no upload folder or list, there is nothing to take.
            Assert.False(m_oSource.UpdateFromRemote(strUpload), "no list of the upload, nothing to take");

            // The folder and its list as this station uploads them, with a profile more.
            Assert.True(m_oSource.CopySharedProfileFolder(SharedFolder, strUpload, true));
            File.WriteAllText(Path.Combine(strUpload, strFolder, "Remote.ini"), "[Scan]");
            // The copied folder's list carries the same time, so the upload is not newer even with
            // an extra profile.
            Assert.False(m_oSource.UpdateFromRemote(strUpload), "the upload is not newer");

            // The central site lists the folder an hour later.
            string strLater = DateTime.Parse(m_oSource.GetProfileFolderModifiedDateTime(strFolder)).AddHours(1).ToUniversalTime().ToString("u");
            SharedProfileFolders oList = new SharedProfileFolders();
            oList.SetDateTime(SharedFolder, DateTime.Parse(strLater));
            using (Stream oFile = File.Create(Path.Combine(strUpload, "SharedProfileMod.xml")))
                new XmlSerializer(typeof(SharedProfileFolders)).Serialize(oFile, oList);

            Assert.True(m_oSource.UpdateFromRemote(strUpload));
            Assert.True(File.Exists(Path.Combine(SharedFolder, "Remote.ini")));
            // The update copies Remote.ini and takes over the uploaded list's time.
            Assert.Equal(strLater, m_oSource.GetProfileFolderModifiedDateTime(strFolder));
        }
    }
}
