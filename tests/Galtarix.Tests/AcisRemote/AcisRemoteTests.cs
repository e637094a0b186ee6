using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Galtarix.ACIS.ACISInterface;
using Galtarix.ACIS.Remote;
using Galtarix.RENLETEC.Error;
using Galtarix.Tests.Data;
using Xunit;

namespace Galtarix.Tests.AcisRemote
{
    /// <summary>
    /// The remote-site client (055) against a stand-in central site on this machine, on a server
    /// path of its own (ACConfig holds the client's timeouts).
    /// </summary>
    public class NetworkClientTests : DataTest, IDisposable
    {
        private readonly CentralSite m_oSite = new CentralSite();
        private ACINetworkClient m_oClient = new ACINetworkClient();
        private readonly string m_strSiteGuid = Guid.NewGuid().ToString("B").ToUpper();

        public NetworkClientTests()
        {
            m_oClient.URL = m_oSite.Url;
            m_oClient.SiteGuid = m_strSiteGuid;
        }

        void IDisposable.Dispose()
        {
            m_oSite.Dispose();
            Dispose();
        }

        private void Answer(ACIClientOperationsEnum eOperation, Func<object[], object> fnAnswer)
        {
            m_oSite.Answer = delegate(ACIClientOperationsEnum e, object[] a, ref object[] r)
            {
                if (e != eOperation) throw new InvalidOperationException(e.ToString());
                return fnAnswer(a);
            };
        }

        private static ACIServerException ServerError(int nError)
        {
            return new ACIServerException(new DorvolinException("ACIS", null, nError, "error " + nError), "error " + nError, null);
        }

        private string Folder(params string[] astrFiles)
        {
            string strFolder = Path.Combine(Server, Guid.NewGuid().ToString("N"));
            foreach (string strFile in astrFiles)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(strFolder, strFile)));
                File.WriteAllText(Path.Combine(strFolder, strFile), strFile);
            }
            Directory.CreateDirectory(strFolder);
            return strFolder;
        }

        [Fact]
        public void CentralSiteInfoComesFromTheServiceThatTheConfigHandlerNames()
        {
            Answer(ACIClientOperationsEnum.GET_CENTRAL_SITE_INFO, a => new ACIRemoteInfo("Central", Guid.NewGuid(), 1, "CS", "10.0", 1, 1, "en-US"));
            m_oClient.URL = "";
            Assert.Equal("Central", m_oClient.GetCentralSiteInfo(m_oSite.Url.TrimEnd('/')).SiteName);
            Assert.Equal("GET config.acis?config=service", m_oSite.Requests[0]);
            Assert.Equal("", m_oClient.URL);
        }

        [Fact]
        public void ValidateUrlAcceptsARunningOrUnavailableSiteOnly()
        {
            Assert.True(m_oClient.ValidateURL(m_oSite.Url));
            m_oSite.Status = 503;
            Assert.True(m_oClient.ValidateURL(m_oSite.Url));
            Assert.Equal(503, m_oClient.LastHttpError);
            m_oSite.Status = 404;
            Assert.False(m_oClient.ValidateURL(m_oSite.Url));
            Assert.Equal(404, m_oClient.LastHttpError);
            Assert.False(m_oClient.ValidateURL("http://localhost:" + CentralSite.FreePort() + "/acis"));
            Assert.Equal(200, m_oClient.LastHttpError);
            Assert.Equal(m_oSite.Url, m_oClient.URL);
        }

        [Fact]
        public void ASiteAskingForALoginGetsTheOneTypedInTheDialog()
        {
            m_oSite.Login = "user:secret";
            Assert.ThrowsAny<Exception>(() => m_oClient.GetCentralSiteInfo(m_oSite.Url));
            Assert.Equal(401, m_oClient.LastHttpError);

            string strPrompt = null;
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
            Assert.NotEqual("secret", m_oClient.Password);

            m_oClient.UserAccountInfo(m_oClient.UserName, m_oClient.Password);
            Assert.True(m_oClient.ValidateURL(m_oClient.URL));
            Assert.Equal("user:secret", m_oSite.SeenLogin);
            Answer(ACIClientOperationsEnum.GET_CENTRAL_SITE_INFO, a => new ACIRemoteInfo("Central", Guid.NewGuid(), 1, "CS", "10.0", 1, 1, "en-US"));
            Assert.Equal("Central", m_oClient.GetCentralSiteInfo(m_oClient.URL).SiteName);
        }

        [Fact]
        public void FilesAreFetchedInPartsAndOnlyWhenChanged()
        {
            byte[] abyFile = Encoding.ASCII.GetBytes("0123456789ABCDEFGHIJKLMNO");
            DateTime dtModified = new DateTime(2020, 1, 2, 3, 4, 5, DateTimeKind.Utc);
            Answer(ACIClientOperationsEnum.GET_FILE_PART, a =>
            {
                long lStart = (long)a[3];
                if (dtModified <= (DateTime)a[2]) return null;
                return new ACIFilePart(abyFile.Skip((int)lStart).Take(10).ToArray(), dtModified, abyFile.Length);
            });
            string strLocal = Path.Combine(Server, "files", "setup.xml");
            Assert.Equal((int)FileGetStatusEnum.Retrieved, m_oClient.GetFile("setup.xml", strLocal, ""));
            Assert.Equal(abyFile, File.ReadAllBytes(strLocal));
            Assert.Equal(dtModified, File.GetLastWriteTimeUtc(strLocal));
            Assert.Equal(new long[] { 0, 10, 20 }, m_oSite.Calls.Select(c => (long)c.Value[3]));
            Assert.Equal(3, m_oSite.Calls.Count(c => (string)c.Value[1] == "setup.xml"));

            Assert.Equal((int)FileGetStatusEnum.UnChanged, m_oClient.GetFile("setup.xml", strLocal, ""));
            Assert.Equal(4, m_oSite.Calls.Count);
        }

        [Fact]
        public void ADownloadStartsOverWhenTheFileChangesOnTheWay()
        {
            byte[] abyFile = Encoding.ASCII.GetBytes("0123456789ABCDEFGHIJKLMNO");
            DateTime dtModified = new DateTime(2020, 1, 2, 3, 4, 5, DateTimeKind.Utc);
            Answer(ACIClientOperationsEnum.GET_FILE_PART, a =>
            {
                long lStart = (long)a[3];
                if (lStart == 10 && abyFile.Length == 25)
                {
                    abyFile = Encoding.ASCII.GetBytes("abcdefghijklmnopqrstuvwxyz");
                    dtModified = dtModified.AddHours(1);
                }
                return new ACIFilePart(abyFile.Skip((int)lStart).Take(10).ToArray(), dtModified, abyFile.Length);
            });
            string strLocal = Path.Combine(Server, "setup.xml");
            Assert.Equal(0, m_oClient.GetFile("setup.xml", strLocal, ""));
            Assert.Equal(abyFile, File.ReadAllBytes(strLocal));
            Assert.Equal(new long[] { 0, 10, 0, 10, 20 }, m_oSite.Calls.Select(c => (long)c.Value[3]));
        }

        [Fact]
        public void AFileFromAPathWithTheSameContentsOnlyTakesTheNewTime()
        {
            DateTime dtModified = new DateTime(2021, 5, 6, 7, 8, 9, DateTimeKind.Utc);
            Answer(ACIClientOperationsEnum.GET_FILE_FROM_PATH, a => new ACIFile(Encoding.ASCII.GetBytes("same"), dtModified));
            string strLocal = Path.Combine(Server, "same.txt");
            File.WriteAllText(strLocal, "same");
            File.SetLastWriteTimeUtc(strLocal, dtModified.AddDays(-1));

            Assert.Equal((int)FileGetStatusEnum.UnChanged, m_oClient.GetFileFromPath(@"\\central\share", "same.txt", strLocal, ""));
            Assert.Equal(dtModified, File.GetLastWriteTimeUtc(strLocal));
            object[] aoArgs = m_oSite.Calls.Single().Value;
            Assert.Equal(new object[] { @"\\central\share", "same.txt", dtModified.AddDays(-1) }, new[] { aoArgs[1], aoArgs[2], ((DateTime)aoArgs[3]).ToUniversalTime() });
        }

        [Fact]
        public void TidStatusTurnsAnUncertainStatusIntoTidDoesNotExist()
        {
            Guid oTid = Guid.NewGuid();
            Answer(ACIClientOperationsEnum.GET_TID_STATUS, a => ACITransferStatusEnum.Complete);
            Assert.Equal((int)ACITransferStatusEnum.Complete, m_oClient.GetTidStatus(oTid.ToString()));
            Assert.Equal(oTid, m_oSite.Calls[0].Value[1]);

            Answer(ACIClientOperationsEnum.GET_TID_STATUS, a => { throw ServerError(8005); });
            Assert.Equal((int)ACITransferStatusEnum.TIDDOESNOTEXIST, m_oClient.GetTidStatus(oTid.ToString()));
            Assert.Equal("error 8005", m_oClient.LastDllError);

            Answer(ACIClientOperationsEnum.GET_TID_STATUS, a => { throw ServerError(8001); });
            Assert.Equal(8001, Assert.ThrowsAny<ACIServerException>(() => m_oClient.GetTidStatus(oTid.ToString())).Error);
            Assert.Equal(3, m_oSite.Calls.Count);
        }

        [Fact]
        public void ActionSendsTheTransferRequestAndGivesItsStatus()
        {
            Guid oTid = Guid.NewGuid();
            ACIBatchRecord oBatch = new ACIBatchRecord();
            Answer(ACIClientOperationsEnum.ACTION, a => ACITransferStatusEnum.ServerQueued);
            Assert.Equal((int)ACITransferStatusEnum.ServerQueued, m_oClient.Action((int)ACIActionEnum.BatchInsert, oTid.ToString(), 5, true, 2, oBatch));
            object[] aoArgs = m_oSite.Calls.Single().Value;
            Assert.Equal(new Guid(m_strSiteGuid), ((ACIRemoteInfoV8)aoArgs[0]).SiteGuid);
            Assert.Equal(new object[] { ACIActionEnum.BatchInsert, oTid, 5, true, 2 }, aoArgs.Skip(2).Take(5));
            Assert.IsType<ACIBatchRecord>(aoArgs[7]);
        }

        [Fact]
        public void EachRemoteCallSendsItsOwnOperation()
        {
            m_oSite.Answer = delegate(ACIClientOperationsEnum e, object[] a, ref object[] r)
            {
                switch (e)
                {
                    case ACIClientOperationsEnum.LOOKUP: return "path of " + a[1];
                    case ACIClientOperationsEnum.GET_ADMIN_DATA:
                    case ACIClientOperationsEnum.GET_BATCHES_TO_DOWNLOAD:
                    case ACIClientOperationsEnum.GET_BATCH_PROPERTIES: return new ACIProperties();
                    case ACIClientOperationsEnum.HAS_PUBLISHED_BATCH_DEF2: return true;
                    case ACIClientOperationsEnum.CONVERT_OFFLINE_ACTIVATION:
                    case ACIClientOperationsEnum.GET_FEATURE_ACTIVATION: r = new object[] { (int)a[a.Length - 1] + 1 }; return "code";
                    default: return null;
                }
            };
            Assert.Equal("path of 42", m_oClient.Lookup("storage", "42"));
            Assert.NotNull(m_oClient.GetAdminData(-1));
            Assert.NotNull(m_oClient.GetBatchesToDownload());
            Assert.NotNull(m_oClient.GetBatchProperties("B1", true));
            m_oClient.UpdateBatchDownloadStatus("B1", InProgressStateEnum.Downloading);
            m_oClient.NotifyBatchRemotelyDeleted("B1");
            m_oClient.UpdateLastDownloadComplete("done");
            Assert.True(m_oClient.HasPublishedBatchDef("D1"));
            int nChallenge = 7;
            Assert.Equal("code", m_oClient.UseVolumeActivations("old", "new", ref nChallenge));
            Assert.Equal(8, nChallenge);
            Assert.Equal("code", m_oClient.GetFeatureActivation(ref nChallenge));
            Assert.Equal(9, nChallenge);

            Assert.Equal(new[] {
                ACIClientOperationsEnum.LOOKUP, ACIClientOperationsEnum.GET_ADMIN_DATA, ACIClientOperationsEnum.GET_BATCHES_TO_DOWNLOAD,
                ACIClientOperationsEnum.GET_BATCH_PROPERTIES, ACIClientOperationsEnum.UPDATE_BATCH_DOWNLOAD_STATUS,
                ACIClientOperationsEnum.NOTIFY_BATCH_REMOTELY_DELETED, ACIClientOperationsEnum.UPDATE_LAST_DWLD_COMPLETE,
                ACIClientOperationsEnum.HAS_PUBLISHED_BATCH_DEF2, ACIClientOperationsEnum.CONVERT_OFFLINE_ACTIVATION,
                ACIClientOperationsEnum.GET_FEATURE_ACTIVATION }, m_oSite.Operations());
            Assert.All(m_oSite.Calls.Skip(1), c => Assert.Equal(new Guid(m_strSiteGuid), ((IACIRemoteInfo)c.Value[0]).SiteGuid));
        }

        [Fact]
        public void ScanProfileFilesLandInTheFolderByName()
        {
            Answer(ACIClientOperationsEnum.GET_SCAN_PROFILE_FILES, a =>
            {
                ACIProperties oFiles = new ACIProperties();
                foreach (string strName in new[] { "one.ini", "two.ini" })
                {
                    ACIProperties oFile = new ACIProperties();
                    oFile.AddString("File Path", @"Scan\" + a[0] + @"\" + strName);
                    oFile.AddByteArray("File Contents", Encoding.ASCII.GetBytes(strName));
                    oFiles.AddAciProperties(strName, oFile);
                }
                return oFiles;
            });
            string strFolder = Folder();
            Assert.Equal((int)ACITransferStatusEnum.Success, m_oClient.GetScanProfileFiles("Source", strFolder));
            Assert.Equal("two.ini", File.ReadAllText(Path.Combine(strFolder, "two.ini")));
            Assert.Equal(2, Directory.GetFiles(strFolder).Length);

            Answer(ACIClientOperationsEnum.GET_SCAN_PROFILE_FILES, a => null);
            Assert.Equal((int)ACITransferStatusEnum.ErrorNoFileData, m_oClient.GetScanProfileFiles("Source", strFolder));
            Assert.Throws<DirectoryNotFoundException>(() => m_oClient.GetScanProfileFiles("Source", Path.Combine(strFolder, "none")));
        }

        [Fact]
        public void FoldersArePostedUnderSiteAndTransactionBehindTheProgressDialog()
        {
            string strFirst = Folder("a.txt", @"sub/b.txt"), strSecond = Folder("c.txt");
            m_oClient.FilesPut(new ArrayList { strFirst, strSecond }, "T1", 4, true);
            Assert.Equal(new[] {
                "upload 4 " + m_strSiteGuid + "/T1/a.txt a.txt", "upload 4 " + m_strSiteGuid + "/T1/sub/b.txt sub/b.txt",
                "upload 4 " + m_strSiteGuid + "/T1/c.txt c.txt" }, m_oSite.Uploads);
            Assert.Empty(Application.OpenForms.Cast<Form>());
        }

        [Fact]
        public void AFailedUploadIsDeletedUnlessItOnlyFailedToMove()
        {
            string strFolder = Folder("a.txt");
            m_oSite.UploadStatus = 500;
            Assert.Throws<WebException>(() => m_oClient.FilePut(strFolder, "T2", 1, false));
            Assert.Equal(new[] { "upload 1 " + m_strSiteGuid + "/T2/a.txt a.txt", "delete 1 " + m_strSiteGuid + "/T2 " }, m_oSite.Uploads);

            m_oSite.Uploads.Clear();
            m_oSite.UploadStatus = 409;
            Assert.Throws<WebException>(() => m_oClient.FilePut(strFolder, "T3", 1, false));
            Assert.Single(m_oSite.Uploads);

            // An old web server component (below version 8) does not take uploads at all.
            m_oSite.UploadStatus = 405;
            m_oSite.Version = "ACIComponent version:7.5.1";
            Assert.Equal(7, m_oClient.GetWebServerComponentVersion());
            Assert.Contains("older version", Assert.ThrowsAny<Exception>(() => m_oClient.FilePut(strFolder, "T4", 1, false)).Message);
        }

        [Fact]
        public void FileCacheIdIsTheNumberTheSiteAnswers()
        {
            Assert.Equal(103, m_oClient.GetFileCacheID(3));
            Assert.Equal("GET config.acis?config=cache&filecache=3", m_oSite.Requests.Single());
        }

        [Fact]
        public void ConnectionFailuresAreTriedThreeTimesAndServerErrorsOnce()
        {
            m_oSite.Status = 500;
            Assert.Throws<WebException>(() => m_oClient.GetAdminData(1));
            Assert.Equal(3, m_oSite.Requests.Count);
            Assert.Contains("cannot be reached", Assert.ThrowsAny<Exception>(() => m_oClient.ChangeUser("u", "a", "b")).Message);
            Assert.Equal(4, m_oSite.Requests.Count);

            m_oSite.Status = 200;
            Answer(ACIClientOperationsEnum.GET_ADMIN_DATA, a => { throw ServerError(8104); });
            Assert.Throws<ACIServerException>(() => m_oClient.GetAdminData(1));
            Assert.Single(m_oSite.Calls);
        }

        [Fact]
        public void TimeoutsComeFromACConfigSplitOverTheTries()
        {
            m_oSite.Delay = 2000;
            WriteACConfig("<ACConfig><ACIServer><BatchUploadTimeout TimeoutSeconds=\"3\"/><TransferTimeout>5</TransferTimeout></ACIServer></ACConfig>");
            m_oClient = new ACINetworkClient { URL = m_oSite.Url };
            Assert.True(m_oClient.ValidateURL(m_oSite.Url));

            WriteACConfig("<ACConfig><ACIServer><BatchUploadTimeout TimeoutSeconds=\"3\"/><ConnectSiteTimeout TimeoutSeconds=\"1\"/></ACIServer></ACConfig>");
            m_oClient = new ACINetworkClient { URL = m_oSite.Url };
            Assert.False(m_oClient.ValidateURL(m_oSite.Url));

            m_oSite.Delay = 0;
            Assert.True(m_oClient.PingWebServer());
            m_oClient.URL = "http://localhost:" + CentralSite.FreePort() + "/acis";
            Assert.False(m_oClient.PingWebServer());
        }
    }
}
