/*
 * Runs the remote site activator's Main by reflection against a server folder made for each test,
 * then checks its exit code and the last line of its error log. The constructor points the
 * LocalPath registry setting at the DataTest server path. The explicit Dispose puts the earlier
 * LocalPath value back, or deletes it if there was none, and then calls the base Dispose, which
 * restores ServerPath and deletes the folder. Between runs, a test seeds the AcisCentralSite table
 * with a primary site URL so the activator gets further before it fails.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Galtarix.RENLETEC.Configuration;
using Galtarix.Tests.Data;
using Galtarix.Tests.Licensing;
using Microsoft.Win32;
using Xunit;

namespace Galtarix.Tests.AcisRemote
{
    /// <summary>
    /// ACIRsa.exe (052) run by its Main: it activates the remote site agent through the ACI client
    /// (019) at the primary central site that the system database names; errors go to the error
    /// log of the local path, which is this test's server path.
    /// </summary>
    public class RsaActivatorTests : DataTest, IDisposable
    {
        /// <summary>
        /// Field initializers run before any constructor body, so this captures the setting before
        /// the constructor overwrites it. A null here means the value was absent, and Dispose then
        /// deletes it instead of writing it back.
        /// </summary>
        private readonly object m_oLocalPath = AscentInfo.GetRegistrySetting("LocalPath", null, false);

        public RsaActivatorTests()
        {
            AscentInfo.SetRegistrySetting("LocalPath", Server, false);
        }

        /// <summary>
        /// Xunit disposes through IDisposable, so this explicit implementation runs first. Its
        /// final call reaches DataTest's public Dispose, which restores ServerPath and deletes the
        /// server folder.
        /// </summary>
        void IDisposable.Dispose()
        {
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(AscentInfo.AscentHKLM))
            {
                if (m_oLocalPath == null) oKey.DeleteValue("LocalPath", false);
                else oKey.SetValue("LocalPath", m_oLocalPath);
            }
            Dispose();
        }

        private int RunAciRsa()
        {
            // Main is static and non-public, so it is looked up by assembly-qualified type name
            // and BindingFlags rather than called directly.
            MethodInfo oMain = Type.GetType("Galtarix.RsaActivator.RsaActivator, ACIRsa").GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static);
            // Main gets an empty string[] as its single parameter, and the boxed result is unboxed
            // to int. Both tests expect 1 on failure.
            return (int)oMain.Invoke(null, new object[] { new string[0] });
        }

        private string LastLoggedError()
        {
            // Single requires exactly one ERR_*.txt file in Server\Logs. A test that runs the
            // activator twice therefore relies on both runs writing to the same file, with Last
            // giving the newest entry.
            return File.ReadAllLines(Directory.GetFiles(Path.Combine(Server, "Logs"), "ERR_*.txt").Single()).Last();
        }

        private static void SetPrimaryCentralSite(string strUrl)
        {
            OpenSystem("INSERT INTO AcisCentralSite (SiteGUID, SiteName, SiteURL, IsPrimary) VALUES ('{6F1C3A52-0000-4A7B-9C1D-0E2F3A4B5C6D}', 'Central', '" + strUrl + "', 1)").Close();
        }

        [Fact]
        public void WithoutAReachableCentralSiteTheActivationFails()
        {
            Assert.Equal(1, RunAciRsa());
            Assert.Contains("no primary central site", LastLoggedError());

            // The port from FreePort is one the test expects nothing to listen on, so the
            // activator's request is expected to log ConnectFailure.
            SetPrimaryCentralSite("http://localhost:" + CentralSite.FreePort() + "/acis");
            Assert.Equal(1, RunAciRsa());
            Assert.Contains("ConnectFailure", LastLoggedError());
        }

        [Fact]
        public void TheCentralSitesActivationIsRefusedByTheLicenceServer()
        {
            using (new TestLicenceServer())
            using (CentralSite oSite = new CentralSite())
            {
                // Here the primary site points at the running test site, so the activator reaches
                // it and the refusal text from the licence server ends up in the log.
                SetPrimaryCentralSite(oSite.Url);
                Assert.Equal(1, RunAciRsa());
                Assert.Contains("Not licensed.", LastLoggedError());
            }
        }
    }
}
