/*
 * Tests call the Main methods of three console programs directly, on a server path that DataTest
 * gives each test, and capture what they print. KcnsTest.Run swaps Console.Out for a StringWriter
 * around one call and keeps the text in Output, so each check on Output sees only the latest run.
 * The site-switch tests work on the URL list in ACConfig.xml. The remove-central-site tests work
 * on AcisCentralSite rows that the constructor inserts, and the restore tests cover the login and
 * usage paths. Each test asserts exit codes and printed text.
 */
using System;
using System.IO;
using Galtarix.IKdoLib;
using Galtarix.Tests.Data;
using Galtarix.Tests.Licensing;
using KcnsRemoveCentralSite;
using KcnsRestoreBatches;
using KcnsSiteSwitch;
using Xunit;

namespace Galtarix.Tests.Kcns
{
    /// <summary>
    /// The KCNS console programs (053, 058, 059) run by their Main on a server path of their own,
    /// whose new system database holds the administrator Admin with no password.
    /// </summary>
    public abstract class KcnsTest : DataTest
    {
        /// <summary>
        /// Overwritten after every Run, even when Main throws.
        /// </summary>
        protected string Output;

        protected int Run(Func<string[], int> fnMain, params string[] astrArgs)
        {
            // The previous writer is put back in finally, so a throwing Main cannot leave the
            // console redirected for later tests.
            TextWriter oOut = Console.Out;
            StringWriter oWriter = new StringWriter();
            Console.SetOut(oWriter);
            try
            {
                return fnMain(astrArgs);
            }
            finally
            {
                Console.SetOut(oOut);
                Output = oWriter.ToString();
            }
        }

        protected string ReadACConfig()
        {
            // Reads the config as text, so tests can compare it exactly with what was written.
            return File.ReadAllText(Path.Combine(Server, "Config", "ACConfig.xml"));
        }
    }

    public class SiteSwitchTests : KcnsTest
    {
        /// <summary>
        /// The two hosts differ in letter case, so removing the lower-case b URL shows that
        /// matching ignores case.
        /// </summary>
        private const string cm_strSites = "<ACConfig><ACIServer><SiteSwitch><URL>http://a.example/acis</URL><URL>http://B.example/acis</URL></SiteSwitch></ACIServer></ACConfig>";

        [Fact]
        public void RemoveTakesOutTheFirstMatchingUrlIgnoringCaseAndViewListsTheRest()
        {
            WriteACConfig(cm_strSites);
            // The arguments are switch, URL, user and password; Admin's password is empty.
            Assert.Equal(0, Run(KcnsSiteSwitchApp.Main, "-R", "http://b.example/acis", "Admin", ""));
            Assert.DoesNotContain("B.example", ReadACConfig());

            Assert.Equal(0, Run(KcnsSiteSwitchApp.Main));
            Assert.Contains("http://a.example/acis", Output);
            Assert.DoesNotContain("Site list is empty", Output);
        }

        [Fact]
        public void EditsNeedAUrlAndALoginAndLeaveTheListAlone()
        {
            WriteACConfig(cm_strSites);
            Assert.Equal(1, Run(KcnsSiteSwitchApp.Main, "/r"));                          // no URL
            Assert.Equal(2, Run(KcnsSiteSwitchApp.Main, "/r", "http://a.example/acis")); // no user
            Assert.Contains("Login required.", Output);
            // Exit codes rise with how far the arguments got: 1 for no URL, 2 for no user, 3 for a
            // wrong password, and none of these changes the file.
            Assert.Equal(3, Run(KcnsSiteSwitchApp.Main, "/r", "http://a.example/acis", "Admin", "wrong"));
            Assert.Contains("Login failed.", Output);
            Assert.Equal(cm_strSites, ReadACConfig());

            // An unknown switch gives 1, and /? gives 0 and prints the usage.
            Assert.Equal(1, Run(KcnsSiteSwitchApp.Main, "/x"));
            Assert.Equal(0, Run(KcnsSiteSwitchApp.Main, "/?"));
            Assert.Contains("/v - View Galtarix Capture Network Server URL primary sites", Output);

            // An empty ACConfig has no SiteSwitch list, which /v reports as empty.
            WriteACConfig("<ACConfig />");
            Assert.Equal(0, Run(KcnsSiteSwitchApp.Main, "/v"));
            Assert.Contains("Site list is empty", Output);
        }

        [Fact]
        public void AddingIsRefusedWithoutTheEnterpriseLicence()
        {
            using (new TestLicenceServer())
            {
                WriteACConfig("<ACConfig />");
                // Even with a licence server running, adding gives 5 and leaves the file
                // unchanged.
                Assert.Equal(5, Run(KcnsSiteSwitchApp.Main, "/url", "http://c.example/acis", "Admin", ""));
                Assert.Contains("requires Galtarix Capture Enterprise license.", Output);
                Assert.Equal("<ACConfig />", ReadACConfig());
            }
        }
    }

    public class RemoveCentralSiteTests : KcnsTest
    {
        public RemoveCentralSiteTests()
        {
            // Each test starts with one primary and two alternate sites; West's URL ends with a
            // slash and East's host is capitalised under https.
            KdoDatabase oDb = OpenSystem();
            AddSite(oDb, "Main", "http://main.example/acis", 1);
            AddSite(oDb, "West", "http://west.example/acis/", 0);
            AddSite(oDb, "East", "https://East.example/acis", 0);
            oDb.Close();
        }

        private static void AddSite(KdoDatabase oDb, string strName, string strURL, int nPrimary)
        {
            KdoCommand oCommand = oDb.GetNewCommand("INSERT INTO AcisCentralSite (SiteGUID, SiteName, SiteURL, IsPrimary) VALUES (@Guid, @Name, @URL, @Primary)");
            // The B format gives the GUID in braces, upper-cased here.
            oCommand.AddParameter("Guid", Guid.NewGuid().ToString("B").ToUpperInvariant());
            oCommand.AddParameter("Name", strName);
            oCommand.AddParameter("URL", strURL);
            oCommand.AddParameter("Primary", nPrimary);
            oCommand.Execute(false);
        }

        private string Sites()
        {
            KdoDatabase oDb = OpenSystem();
            // Ordered by name, so the result does not depend on insert order.
            string strSites = string.Join(",", Rows(oDb, "SELECT SiteName FROM AcisCentralSite ORDER BY SiteName", "SiteName"));
            oDb.Close();
            return strSites;
        }

        [Fact]
        public void RemoveDeletesTheMatchingAlternateSiteAndViewListsTheAlternates()
        {
            // /v lists only the alternates, so main.example, stored with IsPrimary 1, is missing
            // from the output.
            Assert.Equal(0, Run(KcnsRemoveCentralSiteApp.Main, "/v"));
            Assert.Contains("https://East.example/acis", Output);
            Assert.Contains("http://west.example/acis/", Output);
            Assert.DoesNotContain("main.example", Output);

            // No protocol and no /acis: both are added, and case is ignored.
            Assert.Equal(0, Run(KcnsRemoveCentralSiteApp.Main, "-r", "EAST.example/", "Admin", ""));
            // East is gone; West and the primary site remain.
            Assert.Equal("Main,West", Sites());
        }

        [Fact]
        public void OnlyAnAlternateSiteWhoseStoredUrlMatchesIsRemovedAfterALogin()
        {
            Assert.Equal(4, Run(KcnsRemoveCentralSiteApp.Main, "/r", "main.example", "Admin", ""));     // the primary site
            Assert.Equal(4, Run(KcnsRemoveCentralSiteApp.Main, "/r", "west.example", "Admin", ""));     // stored with a trailing slash
            // A protocol other than the stored https does not match.
            Assert.Equal(4, Run(KcnsRemoveCentralSiteApp.Main, "/r", "ftp://East.example", "Admin", ""));
            // Exit codes: 4 for no matching alternate, 2 for no user, 3 for a wrong password, and
            // 1 for no URL, which also prints the usage.
            Assert.Equal(2, Run(KcnsRemoveCentralSiteApp.Main, "/r", "East.example"));
            Assert.Equal(3, Run(KcnsRemoveCentralSiteApp.Main, "/r", "East.example", "Admin", "wrong"));
            Assert.Equal(1, Run(KcnsRemoveCentralSiteApp.Main, "/r"));
            Assert.Contains("/r - Remove", Output);
            // All three sites survive every refused call.
            Assert.Equal("East,Main,West", Sites());
        }
    }

    public class RestoreBatchesTests : KcnsTest
    {
        [Fact]
        public void RestoreRunsAfterTheLoginAndEndsAtTheMissingServerEngine()
        {
            // With a valid login, -d gets as far as the restore and returns 5 when it stops at the
            // server engine error.
            Assert.Equal(5, Run(KcnsRestoreBatchesApp.Main, "-path", Server, "-u", "Admin", "-d"));
            Assert.Contains("An error occurred: The batch restore engine of the central site server", Output);
        }

        [Fact]
        public void LoginAndUsageGiveTheirExitCodes()
        {
            Assert.Equal(2, Run(KcnsRestoreBatchesApp.Main, "-path", Server));
            Assert.Contains("Login required.", Output);
            // /PATH in upper case with a slash is accepted like -path, so the run reaches the
            // login check.
            Assert.Equal(3, Run(KcnsRestoreBatchesApp.Main, "/PATH", Server, "-u", "Admin", "-p", "wrong"));
            Assert.Contains("Login failed.", Output);

            // -paths is not a known switch and gives 4, and -h gives 0 with the usage text.
            Assert.Equal(4, Run(KcnsRestoreBatchesApp.Main, "-paths", Server));
            Assert.Equal(0, Run(KcnsRestoreBatchesApp.Main, "-h"));
            Assert.Contains("-u - Galtarix Capture user name", Output);
        }
    }
}
