/*
 * Tests the remote-site network client, the remote-call wrapper and the installer helper against a
 * central site run in this process. CentralSite writes an ACConfig that names a free port and
 * upload folder 1, registers an HTTP remoting channel on that port and starts the ACI service.
 * Disposing it stops the service and unregisters the channel. NetworkClientTests makes one
 * CentralSite and one client per test, with a fresh site GUID. Listen supplies a server of the
 * test's own for challenges, errors and delays, and uploads land under the site GUID and
 * transaction id, where Uploaded reads them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Galtarix.ACIS.ACISInterface;
using Galtarix.ACIS.ACIService;
using Galtarix.ACIS.AciInstallHelper;
using Galtarix.ACIS.Remote;
using Galtarix.ACService.Host;
using Galtarix.RENLETEC.Configuration;
using Galtarix.Tests.Data;
using Microsoft.Win32;
using Xunit;

namespace Galtarix.Tests.AcisRemote
{
    /// <summary>
    /// The central site (the ACI Service, stubs/ACISrvc) started in this process as the capture
    /// service starts it, on a free port that the server path's ACConfig names for it, with upload
    /// folder 1 under the server path.
    /// </summary>
    public sealed class CentralSite : IDisposable
    {
        public readonly string Url;
        /// <summary>
        /// A field initializer, so it is set before the constructor body writes it into Config.
        /// </summary>
        public readonly string Uploads = Path.Combine(AscentInfo.ServerPath, "Uploads");
        public readonly string Config;
        private readonly HttpServerChannel m_oChannel;
        private readonly ACIServiceImpl m_oService = new ACIServiceImpl();

        public CentralSite()
        {
            int nPort = FreePort();
            Url = "http://localhost:" + nPort + "/acis/";
            // The Service entry gives the port of the ACI service, and Upload Number 1 is the only
            // upload folder, so a cache id for folder 2 has no entry.
            Config = "<ACConfig><Services><ACIS><Service Key=\"ACIS\\ACI Service\" Host=\"localhost\" Protocol=\"http\" Port=\"" + nPort + "\"/></ACIS></Services>" +
                     "<ACIServer><Upload Number=\"1\" Path=\"" + Uploads + "\"/></ACIServer></ACConfig>";
            // Overwrites the server path's ACConfig.xml, so the service and client see this site's
            // port and upload folder.
            File.WriteAllText(Path.Combine(AscentInfo.ServerPath, "Config", "ACConfig.xml"), Config);
            Directory.CreateDirectory(Uploads);
            // The channel name carries the port, since ChannelServices refuses a second channel
            // with the same name and each test makes its own site.
            m_oChannel = new HttpServerChannel("acis-" + nPort, nPort);
            ChannelServices.RegisterChannel(m_oChannel, false);
            m_oService.Init(new ServiceUtil());
            m_oService.Start();
        }

        public static int FreePort()
        {
            // Port 0 lets the system pick a free loopback port, which is read back before the
            // listener is stopped.
            TcpListener oFree = new TcpListener(IPAddress.Loopback, 0);
            oFree.Start();
            int nPort = ((IPEndPoint)oFree.LocalEndpoint).Port;
            oFree.Stop();
            return nPort;
        }

        public void Dispose()
        {
            m_oService.Stop();
            ChannelServices.UnregisterChannel(m_oChannel);
        }
    }

    /// <summary>The remote-site client (055) against the central site, on a server path of its own.</summary>
    public class NetworkClientTests : DataTest, IDisposable
    {
        private readonly CentralSite m_oSite;
        /// <summary>
        /// Not readonly: TimeoutsComeFromACConfig replaces it with clients made after new ACConfig
        /// text is written.
        /// </summary>
        private ACINetworkClient m_oClient = new ACINetworkClient();
        /// <summary>
        /// Braced upper-case GUID, the form in which this site's upload folder is named.
        /// </summary>
        private readonly string m_strSiteGuid = Guid.NewGuid().ToString("B").ToUpper();

        public NetworkClientTests()
        {
            m_oSite = new CentralSite();
            m_oClient.URL = m_oSite.Url;
            m_oClient.SiteGuid = m_strSiteGuid;
        }

        /// <summary>
        /// Implemented explicitly, so the Dispose() call inside reaches DataTest's public Dispose
        /// instead of recursing; the central site is stopped first.
        /// </summary>
        void IDisposable.Dispose()
        {
            m_oSite.Dispose();
            Dispose();
        }

        /// <summary>A web server of the test's own, for answers that the central site does not give.</summary>
        private static HttpListener Listen(out string strUrl, Action<HttpListenerContext> fnAnswer)
        {
            // The trailing slash is needed, since HttpListener only accepts prefixes that end in
            // '/'.
            strUrl = "http://localhost:" + CentralSite.FreePort() + "/acis/";
            HttpListener oListener = new HttpListener();
            oListener.Prefixes.Add(strUrl);
            oListener.Start();
            new Thread(() =>
            {
                // Disposing the listener at the end of the test's using makes GetContext throw,
                // which ends this loop quietly.
                try
                {
                    while (true)
                    {
                        HttpListenerContext oContext = oListener.GetContext();
                        // Each request is answered on the thread pool, so a slow answer does not
                        // hold up the next GetContext; the response is closed after fnAnswer
                        // returns.
                        ThreadPool.QueueUserWorkItem(delegate { fnAnswer(oContext); oContext.Response.Close(); });
                    }
                }
                catch (Exception) { }
            }) { IsBackground = true }.Start();
            return oListener;
        }

        private static void Write(HttpListenerContext oContext, string strAnswer)
        {
            byte[] abyAnswer = Encoding.UTF8.GetBytes(strAnswer);
            oContext.Response.OutputStream.Write(abyAnswer, 0, abyAnswer.Length);
        }

        private string Folder(params string[] astrFiles)
        {
            // A fresh folder under the server path; each file holds its own relative path as
            // contents, so an upload can be checked by reading it.
            string strFolder = Path.Combine(Server, Guid.NewGuid().ToString("N"));
            foreach (string strFile in astrFiles)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(strFolder, strFile)));
                File.WriteAllText(Path.Combine(strFolder, strFile), strFile);
            }
            // Also creates the folder when no files are given.
            Directory.CreateDirectory(strFolder);
            return strFolder;
        }

        private string Uploaded(string strTid, string strFile)
        {
            return File.ReadAllText(Path.Combine(m_oSite.Uploads, m_strSiteGuid, strTid, strFile));
        }

        [Fact]
        public void CentralSiteInfoIsTheCentralSitesOwn()
        {
            // Cleared to show that GetCentralSiteInfo uses the URL it is given and leaves the
            // client's URL as it was.
            m_oClient.URL = "";
            IACIRemoteInfo oInfo = m_oClient.GetCentralSiteInfo(m_oSite.Url.TrimEnd('/'));
            // The expected text is the central site's SiteInfo row, SiteName and braced upper-case
            // SiteGUID joined by '|'.
            Assert.Equal(Rows(OpenSystem(), "SELECT * FROM SiteInfo", "SiteName", "SiteGUID").Single(), oInfo.SiteName + "|" + oInfo.SiteGuid.ToString("B").ToUpper());
            Assert.Equal("", m_oClient.URL);
        }

        [Fact]
        public void ValidateUrlAcceptsARunningOrUnavailableSiteOnly()
        {
            Assert.True(m_oClient.ValidateURL(m_oSite.Url));
            Assert.False(m_oClient.ValidateURL(m_oSite.Url + "none"));
            Assert.Equal(404, m_oClient.LastHttpError);
            // The web server still answers, with 503, and the URL still counts as valid.
            WriteACConfig("<ACConfig />");   // no ACI service is entered
            Assert.True(m_oClient.ValidateURL(m_oSite.Url));
            Assert.Equal(503, m_oClient.LastHttpError);
            // A port with nothing listening fails validation, and LastHttpError is then expected
            // to read 200.
            Assert.False(m_oClient.ValidateURL("http://localhost:" + CentralSite.FreePort() + "/acis"));
            Assert.Equal(200, m_oClient.LastHttpError);
            // Validation leaves the client's URL as set in the constructor.
            Assert.Equal(m_oSite.Url, m_oClient.URL);
        }

        [Fact]
        public void ASiteAskingForALoginGetsTheOneTypedInTheDialog()
        {
            string strUrl, strSeen = null;
            using (Listen(out strUrl, c =>
            {
                // A request without an Authorization header gets a Basic challenge; for a later
                // one, the six characters of 'Basic ' are stripped and the rest is decoded from
                // Base64 into user:password.
                string strAuth = c.Request.Headers["Authorization"];
                if (strAuth == null)
                {
                    c.Response.StatusCode = 401;
                    c.Response.AddHeader("WWW-Authenticate", "Basic realm=\"acis\"");
                }
                else
                    strSeen = Encoding.UTF8.GetString(Convert.FromBase64String(strAuth.Substring(6)));
            }))
            {
                m_oClient.URL = strUrl;
                // Without credentials the call fails and records the 401.
                Assert.ThrowsAny<Exception>(() => m_oClient.GetCentralSiteInfo(strUrl));
                Assert.Equal(401, m_oClient.LastHttpError);

                string strPrompt = null;
                // The login dialog is modal, so this timer fills it in from the message loop that
                // ShowAuthDialog runs.
                System.Windows.Forms.Timer oTimer = new System.Windows.Forms.Timer { Interval = 100 };
                oTimer.Tick += delegate
                {
                    Form oForm = Application.OpenForms.OfType<ACISfrmAuthenticationInfo>().FirstOrDefault();
                    if (oForm == null) return;
                    oTimer.Stop();
                    strPrompt = Dialogs.Find<Label>(oForm, "lblEnterCredentials").Text;
                    Dialogs.Find<TextBox>(oForm, "txtUserName").Text = "user";
                    Dialogs.Find<TextBox>(oForm, "txtPassword").Text = "secret";
                    Dialogs.Find<Button>(oForm, "btnOK").PerformClick();
                };
                oTimer.Start();
                Assert.True(m_oClient.ShowAuthDialog(0));
                Assert.Contains("localhost", strPrompt);
                Assert.Equal("user", m_oClient.UserName);
                // The stored Password is not the typed text, yet passing it back through
                // UserAccountInfo makes the next request send user:secret.
                Assert.NotEqual("secret", m_oClient.Password);

                m_oClient.UserAccountInfo(m_oClient.UserName, m_oClient.Password);
                Assert.True(m_oClient.ValidateURL(m_oClient.URL));
                Assert.Equal("user:secret", strSeen);
            }
        }

        [Fact]
        public void FilesAreFetchedInPartsAndOnlyWhenChanged()
        {
            // 150000 bytes from a seeded Random, the same on every run.
            byte[] abyFile = new byte[150000];
            new Random(1).NextBytes(abyFile);
            DateTime dtModified = new DateTime(2020, 1, 2, 3, 4, 5, DateTimeKind.Utc);
            File.WriteAllBytes(Path.Combine(Server, "setup.bin"), abyFile);
            // The time is set in UTC so the copy's time can be compared exactly.
            File.SetLastWriteTimeUtc(Path.Combine(Server, "setup.bin"), dtModified);
            string strLocal = Path.Combine(Server, "files", "setup.bin");
            Assert.Equal((int)FileGetStatusEnum.Retrieved, m_oClient.GetFile("setup.bin", strLocal, ""));
            Assert.Equal(abyFile, File.ReadAllBytes(strLocal));
            Assert.Equal(dtModified, File.GetLastWriteTimeUtc(strLocal));
            Assert.Equal((int)FileGetStatusEnum.UnChanged, m_oClient.GetFile("setup.bin", strLocal, ""));
        }

        [Fact]
        public void AFileFromAPathWithTheSameContentsOnlyTakesTheNewTime()
        {
            DateTime dtModified = new DateTime(2021, 5, 6, 7, 8, 9, DateTimeKind.Utc);
            // The share's file and the local file both contain 'same.txt', since Folder writes
            // each name as its contents; only the local file's time is a day older.
            string strShare = Folder("same.txt"), strLocal = Path.Combine(Server, "same.txt");
            File.SetLastWriteTimeUtc(Path.Combine(strShare, "same.txt"), dtModified);
            File.WriteAllText(strLocal, "same.txt");
            File.SetLastWriteTimeUtc(strLocal, dtModified.AddDays(-1));

            // Same contents: nothing is copied and UnChanged is returned, but the local file takes
            // the share's time.
            Assert.Equal((int)FileGetStatusEnum.UnChanged, m_oClient.GetFileFromPath(strShare, "same.txt", strLocal, ""));
            Assert.Equal(dtModified, File.GetLastWriteTimeUtc(strLocal));
        }

        [Fact]
        public void TidStatusTurnsAnUncertainStatusIntoTidDoesNotExist()
        {
            string strTid = Guid.NewGuid().ToString();
            // An unknown transaction id yields TIDDOESNOTEXIST and an error text naming the id.
            Assert.Equal((int)ACITransferStatusEnum.TIDDOESNOTEXIST, m_oClient.GetTidStatus(strTid));
            Assert.Contains(strTid, m_oClient.LastDllError);
            // After a put to upload folder 1 under that id, the status reads NotStarted.
            m_oClient.FilePut(Folder("a.txt"), strTid, 1, false);
            Assert.Equal((int)ACITransferStatusEnum.NotStarted, m_oClient.GetTidStatus(strTid));
        }

        [Fact]
        public void EachRemoteCallSendsItsOwnOperation()
        {
            // The wrapper calls the fake service, which records each call's operation in order.
            Answers oServer = new Answers();
            ACIServerWrap oWrap = new ACIServerWrap { ACIService = oServer };
            ACIRemoteInfo oInfo = new ACIRemoteInfo("Remote", Guid.NewGuid(), 2, "RS", "10.0", 1, 1, "en-US");
            Assert.Equal("path of 42", oWrap.Lookup("storage", "42"));
            Assert.NotNull(oWrap.GetAdminData(oInfo, -1, DateTime.UtcNow));
            Assert.NotNull(oWrap.GetBatchesToDownload(oInfo));
            Assert.NotNull(oWrap.GetBatchProperties(oInfo, "B1", true));
            oWrap.UpdateBatchDownloadStatus(oInfo, "B1", InProgressStateEnum.Downloading);
            oWrap.NotifyBatchRemotelyDeleted(oInfo, "B1");
            oWrap.UpdateLastDownloadComplete(oInfo, "done");
            Assert.True(oWrap.HasPublishedBatchDef2(oInfo, "D1"));
            // The fake returns the last argument plus one as the ref argument, so the challenge
            // goes from 7 to 8 and then to 9.
            int nChallenge = 7;
            Assert.Equal("code", oWrap.UseVolumeActivations(oInfo, "old", "new", ref nChallenge));
            Assert.Equal(8, nChallenge);
            Assert.Equal("code", oWrap.GetFeatureActivation(oInfo, ref nChallenge));
            Assert.Equal(9, nChallenge);
            Assert.Equal(ACITransferStatusEnum.ServerQueued, oWrap.Action(oInfo, DateTime.UtcNow, ACIActionEnum.BatchInsert, Guid.NewGuid(), 5, true, 2, new ACIBatchRecord()));

            // UseVolumeActivations is expected to send CONVERT_OFFLINE_ACTIVATION; the other calls
            // send the operation matching their own names.
            Assert.Equal(new[] {
                ACIClientOperationsEnum.LOOKUP, ACIClientOperationsEnum.GET_ADMIN_DATA, ACIClientOperationsEnum.GET_BATCHES_TO_DOWNLOAD,
                ACIClientOperationsEnum.GET_BATCH_PROPERTIES, ACIClientOperationsEnum.UPDATE_BATCH_DOWNLOAD_STATUS,
                ACIClientOperationsEnum.NOTIFY_BATCH_REMOTELY_DELETED, ACIClientOperationsEnum.UPDATE_LAST_DWLD_COMPLETE,
                ACIClientOperationsEnum.HAS_PUBLISHED_BATCH_DEF2, ACIClientOperationsEnum.CONVERT_OFFLINE_ACTIVATION,
                ACIClientOperationsEnum.GET_FEATURE_ACTIVATION, ACIClientOperationsEnum.ACTION }, oServer.Operations.ToArray());
        }

        /// <summary>An ACI service of the test's own for the operations that the central site does not serve.</summary>
        private class Answers : IACIServer
        {
            /// <summary>
            /// Each operation passed to Execute, in call order.
            /// </summary>
            public readonly List<ACIClientOperationsEnum> Operations = new List<ACIClientOperationsEnum>();

            public Exception Execute(ACIClientOperationsEnum e, object[] a, ref object oReturn, ref object[] aoRefArgs)
            {
                Operations.Add(e);
                // For the two activation operations the last argument, the challenge, comes back
                // incremented as the only ref argument.
                if (e == ACIClientOperationsEnum.CONVERT_OFFLINE_ACTIVATION || e == ACIClientOperationsEnum.GET_FEATURE_ACTIVATION)
                    aoRefArgs = new object[] { (int)a[a.Length - 1] + 1 };
                // LOOKUP returns 'path of ' plus its second argument, HAS_PUBLISHED_BATCH_DEF2
                // true and ACTION ServerQueued. Calls with aoRefArgs filled get "code", and any
                // other call with an empty aoRefArgs gets an empty ACIProperties.
                oReturn = e == ACIClientOperationsEnum.LOOKUP ? "path of " + a[1] : e == ACIClientOperationsEnum.HAS_PUBLISHED_BATCH_DEF2 ? true
                        : e == ACIClientOperationsEnum.ACTION ? ACITransferStatusEnum.ServerQueued : aoRefArgs.Length > 0 ? "code" : (object)new ACIProperties();
                // Returning null reports no error.
                return null;
            }

            public void ChangeNotified()
            {
            }
        }

        [Fact]
        public void FoldersArePostedUnderSiteAndTransactionBehindTheProgressDialog()
        {
            string strFirst = Folder("a.txt", @"sub/b.txt"), strSecond = Folder("c.txt");
            // The cache id of upload folder 1; both folders go under transaction T1.
            m_oClient.FilesPut(new ArrayList { strFirst, strSecond }, "T1", m_oClient.GetFileCacheID(1), true);
            // The subfolder path is kept, and the files of both folders share one transaction
            // folder.
            Assert.Equal("a.txt|sub/b.txt|c.txt", Uploaded("T1", "a.txt") + "|" + Uploaded("T1", "sub/b.txt") + "|" + Uploaded("T1", "c.txt"));
            // The progress dialog shown during the upload is closed again.
            Assert.Empty(Application.OpenForms.Cast<Form>());
            // ACConfig lists only upload folder 1, so asking for folder 2 fails.
            Assert.Throws<WebException>(() => m_oClient.GetFileCacheID(2));
        }

        [Fact]
        public void AFailedUploadIsDeleted()
        {
            string strFolder = Folder("a.txt", "sub/b.txt");
            Directory.CreateDirectory(Path.Combine(m_oSite.Uploads, m_strSiteGuid, "T2"));
            // A plain file named sub stands where the upload needs the folder for sub/b.txt, so
            // the upload fails partway.
            File.WriteAllText(Path.Combine(m_oSite.Uploads, m_strSiteGuid, "T2", "sub"), "a file where the folder sub goes");
            Assert.Throws<WebException>(() => m_oClient.FilePut(strFolder, "T2", 1, false));
            // The whole transaction folder is removed, including the file that was there before.
            Assert.False(Directory.Exists(Path.Combine(m_oSite.Uploads, m_strSiteGuid, "T2")));
        }

        [Fact]
        public void ConnectionFailuresAreTriedThreeTimesAndServerErrorsOnce()
        {
            string strUrl;
            int nRequests = 0;
            // Every request gets 500; the count goes through Interlocked because requests are
            // answered on pool threads.
            using (Listen(out strUrl, c => { Interlocked.Increment(ref nRequests); c.Response.StatusCode = 500; }))
            {
                m_oClient.URL = strUrl;
                Assert.Throws<WebException>(() => m_oClient.GetAdminData(1));
                // GetAdminData sent three requests before failing.
                Assert.Equal(3, nRequests);
                Assert.Contains("cannot be reached", Assert.ThrowsAny<Exception>(() => m_oClient.ChangeUser("u", "a", "b")).Message);
                // ChangeUser sent a single request, and its error says the site cannot be reached.
                Assert.Equal(4, nRequests);
            }
            m_oClient.URL = m_oSite.Url;
            // The real central site answers but does not serve GetAdminData, which raises
            // ACIServerException.
            Assert.Contains("does not serve the operation", Assert.Throws<ACIServerException>(() => m_oClient.GetAdminData(1)).Message);
        }

        [Fact]
        public void TimeoutsComeFromACConfigSplitOverTheTries()
        {
            string strUrl;
            // Captured by the answer below, so changing it later changes the delay of later
            // requests.
            int nDelay = 2000;
            using (Listen(out strUrl, c => { Thread.Sleep(nDelay); Write(c, "localhost:1"); }))
            {
                // Each answer takes two seconds, and with these timeouts validation still
                // succeeds.
                WriteACConfig("<ACConfig><ACIServer><BatchUploadTimeout TimeoutSeconds=\"3\"/><TransferTimeout>5</TransferTimeout></ACIServer></ACConfig>");
                // A new client for each ACConfig, whose timeouts the test expects it to use.
                m_oClient = new ACINetworkClient { URL = strUrl };
                Assert.True(m_oClient.ValidateURL(strUrl));

                // A one-second ConnectSiteTimeout is shorter than the two-second answer, so
                // validation fails.
                WriteACConfig("<ACConfig><ACIServer><BatchUploadTimeout TimeoutSeconds=\"3\"/><ConnectSiteTimeout TimeoutSeconds=\"1\"/></ACIServer></ACConfig>");
                m_oClient = new ACINetworkClient { URL = strUrl };
                Assert.False(m_oClient.ValidateURL(strUrl));

                // Answers now come at once, so a ping succeeds, while a port with nothing
                // listening fails.
                nDelay = 0;
                Assert.True(m_oClient.PingWebServer());
                m_oClient.URL = "http://localhost:" + CentralSite.FreePort() + "/acis";
                Assert.False(m_oClient.PingWebServer());
            }
        }
    }

    /// <summary>The internet server installer's calls (002) to the central site's ACI service.</summary>
    public class AciInstallTests : DataTest
    {
        /// <summary>
        /// The installer's key under the local machine hive, created for the test and deleted in
        /// the finally block.
        /// </summary>
        private const string cm_strKey = @"Software\Galtarix Image Products\Ascent Capture Internet Server";

        /// <summary>
        /// One row, keyed "1", holding a new braced upper-case SiteGUID and the name, in the form
        /// WriteAciData takes for a table.
        /// </summary>
        private static ACIProperties Site(string strName)
        {
            ACIProperties oRow = new ACIProperties();
            oRow.AddString("SiteGUID", "{" + Guid.NewGuid().ToString().ToUpper() + "}");
            oRow.AddString("SiteName", strName);
            ACIProperties oData = new ACIProperties();
            oData.AddAciProperties("1", oRow);
            return oData;
        }

        [Fact]
        public void TheInstallerWritesInATransactionAndCountsTheRowsAtTheCentralSite()
        {
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(cm_strKey))
            {
                // forward.dll is in <InstallPath>\bin\web\bin: the folder above the programs.
                oKey.SetValue("InstallPath", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..")));
                // ACPath points the helper at the test's server path.
                oKey.SetValue("ACPath", Server);
            }
            try
            {
                using (CentralSite oSite = new CentralSite())
                {
                    AciInstallHelper oHelper = new AciInstallHelper();
                    Assert.True(oHelper.VerifyExecuteRights());
                    // Connects the helper to the central site's ACI service before any transaction
                    // begins.
                    oHelper.InitAciService();
                    oHelper.BeginTransaction();
                    oHelper.WriteAciData("AcisRemoteSite", Site("Boston"));
                    // The row counts while the transaction is open, and the rollback removes it.
                    Assert.Equal(1, oHelper.TableRecordCount("AcisRemoteSite"));
                    oHelper.RollBackTransaction();
                    Assert.Equal(0, oHelper.TableRecordCount("AcisRemoteSite"));
                    oHelper.BeginTransaction();
                    oHelper.WriteAciData("AcisRemoteSite", Site("Denver"));
                    oHelper.CommitTransaction();
                    // Once committed, Denver is in the central site's database.
                    Assert.Equal("Denver", Rows(OpenSystem(), "SELECT SiteName FROM AcisRemoteSite", "SiteName").Single());

                    // A commit with no open transaction throws; CheckACIServiceForErrors reports
                    // that error once as host and message, and a second check finds it cleared.
                    Assert.Throws<ACIServerException>(() => oHelper.CommitTransaction());
                    Assert.Equal(new[] { "localhost,No transaction of the installer is open." }, oHelper.CheckACIServiceForErrors(Server));
                    Assert.Empty(oHelper.CheckACIServiceForErrors(Server));
                    // The check is given the host and port taken from the site's URL.
                    Assert.Contains(": written", new AciServerCheckHelper().GetACISWriteCheckResult(new Uri(oSite.Url).Authority));
                }
            }
            finally
            {
                // Removes the key even when an assertion failed.
                Registry.LocalMachine.DeleteSubKeyTree(cm_strKey);
            }
        }
    }
}
