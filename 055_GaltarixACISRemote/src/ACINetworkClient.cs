/*
 * Connects a client station to a remote server. It uses a .NET Remoting proxy for service calls
 * such as listing and updating batches, lookups, transfer status, actions, activations and admin
 * data, and plain HTTP requests for configuration queries, file uploads and folder deletes. Before
 * a service call, ConnectACIService checks m_bResetConnection; when it is set, it asks the config
 * handler for the service path, builds the proxy and sets its credentials, client certificate and
 * timeout. Most service calls use the same loop: server-side ACIServerException is rethrown at
 * once, while other failures go to HandleConnException, which forces a reconnect and allows up to
 * cm_nMaxTries attempts. Uploads walk a folder tree and post each file, either inline or through a
 * progress dialog, sharing the current-transfer fields, a cancel flag and a captured exception.
 * Timeouts are read once from ACConfig, and credentials come from UserAccountInfo or from a static
 * cache shared by every instance.
 */
using System;
using System.Collections;
using System.Net;
using AciNetCl;
using System.Net.Sockets;
using System.IO;
using System.Text;
using System.Collections.Specialized;
using System.Windows.Forms;
using System.Resources;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using System.Globalization;
using System.Security.Permissions;
using System.Threading;
using System.Security.Cryptography.X509Certificates;
using Galtarix.RENLETEC.Log;
using Galtarix.ACIS.ACISInterface;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Remoting;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Xml;
using Galtarix.RENLETEC.Strings;

namespace Galtarix.ACIS.Remote
{
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("00029C46-4CAB-4cac-87B8-BEB59F89D878")]
	[ComVisible(true)]

	public class ACINetworkClient : IACINetworkClient
	{
		/// <summary>
		/// Number of attempts each retry loop makes before the connection error is rethrown;
		/// GetWebConnectTimeout also divides the web timeout by it, so 270 s becomes 90 s per
		/// attempt.
		/// </summary>
		static readonly int cm_nMaxTries = 3;
		/// <summary>
		/// Read size in bytes for CopyStream; an upload of 25000 bytes is sent in three writes of
		/// 10240, 10240 and 4520 bytes.
		/// </summary>
		static readonly int cm_nStreamCopyBufferSize = 10240;
		/// <summary>
		/// Static, so one set of cached credentials is shared by every instance in the process;
		/// ShowAuthDialog fills it with the user name and the encrypted password.
		/// </summary>
		private static NetworkCredential sm_oCachedCredentials = new NetworkCredential();
		/// <summary>
		/// When true, the UserName and Password getters and UserAccountInfo read the static cache
		/// instead of this instance's fields; because it is static, setting it through one instance
		/// changes the behaviour of all of them.
		/// </summary>
		private static bool sm_bDontStoreCredentials;
		
		static readonly string cm_strUploadHandlerName = "upload.acis";
		static readonly string cm_strConfigHandlerName = "config.acis";
		/// <summary>
		/// Query string appended to the config handler by GetWebServerComponentVersion.
		/// </summary>
		static readonly string cm_strCheckACIComponentVersion = "?config=version";
		/// <summary>
		/// Header name and values that tell the upload handler whether a POST is a file upload
		/// (FilePost) or a folder delete (DeleteFolder).
		/// </summary>
		static readonly string cm_strHeaderNameFileCache = "filecache";
		static readonly string cm_strHeaderValueFileCacheDelete = "delete";
		static readonly string cm_strHeaderValueFileCacheUpload = "upload";
		/// <summary>
		/// Header that carries the file cache ID in both upload and delete requests.
		/// </summary>
		static readonly string cm_strHeaderNameACIUpload = "aciupload";
		/// <summary>
		/// Header that carries the target path, built from the site GUID, transaction GUID and
		/// relative file or folder names.
		/// </summary>
		static readonly string cm_strHeaderNameTID = "TID";
		/// <summary>
		/// Key argument passed unchanged to ACUtilExtended by EncryptDecrypt for both encryption
		/// and decryption.
		/// </summary>
		static readonly string cm_strInit = "ENCRYPTION_KEY_PLACEHOLDER";
		
		/// <summary>
		/// Element and attribute names that UpdateTimeout looks up under the ACIServer element of
		/// the ACConfig XML.
		/// </summary>
		private const string cm_strAcisElement = "ACIServer";
		private const string cm_strWebConnectTimeoutElement = "BatchUploadTimeout";
		private const string cm_strWebConnectTimeoutAttribute = "TimeoutSeconds";
		private const string cm_strConnectSiteTimeoutElement = "ConnectSiteTimeout";
		private const string cm_strConnectSiteTimeoutAttribute = "TimeoutSeconds";
		private const string cm_TransferTimeoutElement = "TransferTimeout";
		/// <summary>
		/// Server error code that GetTidStatus turns into ACITransferStatusEnum.TIDDOESNOTEXIST
		/// instead of rethrowing.
		/// </summary>
		private const int ERROR_TID_STATUS_UNCERTAIN = 8005;

		/// <summary>
		/// Site identity fields; GetRemoteSiteInfo packs them into a new ACIRemoteInfoV8 for every
		/// service call that needs site info.
		/// </summary>
		private Guid m_oSiteGuid = new Guid();
		private int m_nSiteID = 0;
		private int m_nBatchCatSchemaVersion = 1;
		private int m_nBatchSchemaVersion = 1;
		private Guid m_oPrimarySiteGuid = new Guid();
		private string m_strWebServerURL = "";
		private string m_strSiteName = "";
		private string m_strStationID = "";
		private string m_strACVersion = "";
		private string m_strRemoteSiteCulture = "";
		/// <summary>
		/// Static, so the last HTTP status is shared across instances; request methods reset it to
		/// 200 before sending and overwrite it from any WebException response, and FileCopyPut
		/// reads it to decide whether to delete a failed upload.
		/// </summary>
		private static  int	m_nLastHttpError = 200;
		/// <summary>
		/// In the code here, only GetTidStatus sets this, to the server message for an uncertain
		/// TID.
		/// </summary>
		private string m_strLastDllError = "";
		/// <summary>
		/// Created on the first successful ConnectACIService as an ACIServerWrap; on later
		/// reconnects only the wrapped proxy is replaced, so the same object keeps serving the
		/// interface casts.
		/// </summary>
		private IACIClient m_oACIService = null;
		/// <summary>
		/// Built by UserAccountInfo; null makes GetCredentials fall back to the process default
		/// credentials.
		/// </summary>
		private NetworkCredential m_oNetworkCredentials = null;
		private string m_strUserName = "";
		private string m_strPassword = "";
		/// <summary>
		/// Progress form for the upload in progress; the m_strCurrent* fields below carry the
		/// upload arguments to FileCopyPut, which takes no parameters because it is passed as a
		/// ThreadStart.
		/// </summary>
		private ACISfrmFileCopy m_frmFileCopy = null;
		private string m_strCurrentSourceFile = null;
		private string m_strCurrentTransactionGUID = null;
		private int m_nCurrentFileCacheID = 0;
		/// <summary>
		/// Set by the dialog's cancel event and polled by POSTFilesPut after each file; FilesPut
		/// clears it once per call.
		/// </summary>
		private bool m_bFileCopyDialogCancel = false;
		/// <summary>
		/// Failure recorded by POSTFilesPut or FileCopyPut so that FilesPut can rethrow it on the
		/// caller's thread once the dialog has closed.
		/// </summary>
		private Exception m_exFileCopyException = null;
		/// <summary>
		/// Starts true so the first ConnectACIService builds a proxy; ResetConnection, URL changes
		/// and HandleConnException set it again, and only a successful connect clears it.
		/// </summary>
		private bool m_bResetConnection = true;
		/// <summary>
		/// Service path returned by the config handler; most calls clear it so the active server is
		/// looked up again, and a non-empty value is sent back as the service parameter in the next
		/// lookup.
		/// </summary>
		private string m_strACIService = "";
		private int m_nWebConnectTimeout = 270; // 270 seconds (4.5 minutes), should be less than ACConfig's Transfer timeout (300 seconds)
		/// <summary>
		/// Seconds PingWebServer waits for its ping thread; UpdateTimeout may replace the value
		/// from ACConfig.
		/// </summary>
		private int m_nConnectSiteTimeout = 5; // 5 seconds
		/// <summary>
		/// Client certificate found by IfExistsCacheCertificate; when null, no certificate is
		/// attached to proxies or requests.
		/// </summary>
		private X509Certificate2 m_oX509Certificate2 = null;
		/// <summary>
		/// Makes UpdateTimeout read ACConfig only once per instance; it is set before the read, so
		/// a failing read is not retried and the defaults remain.
		/// </summary>
		private bool m_bTimeoutsUpdated = false;
		/// <summary>
		/// Stays 0 unless ACConfig supplies a value; GetWebConnectTimeout uses it only when it is
		/// larger than the web connect timeout.
		/// </summary>
		private int m_nTransferTimeout;

		/// <summary>
		/// Carries an exception from the PingLoop worker thread back to PingWebServer, which
		/// rethrows it on the calling thread.
		/// </summary>
		internal class ThreadParam
		{
			private Exception m_oException = null;
			internal Exception Exception
			{
				get { return m_oException; }
				set { m_oException = value; }
			}
			
			internal void Clear()
			{
				m_oException = null;
			}
		}

		#region Constructors

		/// <summary>
		/// Registers an HTTP channel with the custom client formatter sink only when no channel
		/// named "http" exists; channel registration is process-wide, so later instances reuse the
		/// first one. It then tries to load the client certificate.
		/// </summary>
		public ACINetworkClient()
		{
			IChannel oChannel = ChannelServices.GetChannel("http");

			if (oChannel == null)
			{
				oChannel = new HttpChannel(null, new CaptureClientFormatterSinkProvider(), null);
				ChannelServices.RegisterChannel(oChannel, false);
			}

			IfExistsCacheCertificate();
		}

		/// <summary>
		/// Chains to the default constructor so the channel and certificate are set up first; the
		/// primary site GUID is then sent with every GetRemoteSiteInfo payload.
		/// </summary>
		public ACINetworkClient(Guid oPrimarySiteGuid)  : this()
		{
			m_oPrimarySiteGuid = oPrimarySiteGuid;
		}

		#endregion Constructors
		#region Properties

		public string URL
		{
			set
			{
				string oValue = value;
				
				m_strWebServerURL = FixURL(oValue);				
				ResetConnection();
			}
			get
			{
				return m_strWebServerURL;
			}
		}

		public string SiteName
		{
			set
			{
				string oValue = value;
				
				m_strSiteName = oValue;				
			}
			get
			{
				return m_strSiteName;
			}
		}

		public string SiteGuid
		{
			set
			{
				string oValue = value;

				// Guid parsing throws FormatException on a malformed string, and the previous
				// value is kept.
				m_oSiteGuid = new Guid(oValue);
			}
			get
			{
				// Returned in braces and upper case; FileCopyPut and the delete path use this text
				// as the first segment of the server-side upload path.
				return m_oSiteGuid.ToString("B").ToUpper();
			}
		}

		public int SiteID
		{
			set
			{
				int oValue = value;

				m_nSiteID = oValue;
			}
			get
			{
				return m_nSiteID;
			}
		}

		public string StationID
		{
			set
			{
				string oValue = value;
				
				m_strStationID = oValue;				
			}
			get
			{
				return m_strStationID;
			}
		}

		public string ACVersion
		{
			set
			{
				string oValue = value;
				
				m_strACVersion = oValue;				
			}
			get
			{
				return m_strACVersion;
			}
		}

		public int BatchCatSchemaVersion
		{
			set
			{
				int oValue = value;
				
				m_nBatchCatSchemaVersion = oValue;
			}
			get
			{
				return m_nBatchCatSchemaVersion;
			}
		}

		public int BatchSchemaVersion
		{
			set
			{
				int oValue = value;
				
				m_nBatchSchemaVersion = oValue;				
			}
			get
			{
				return m_nBatchSchemaVersion;
			}
		}

		public string RemoteSiteCulture
		{
			set
			{
				string oValue = value;
				
				// Left empty, it is filled in with the current thread culture name, such as
				// "en-US", the first time GetRemoteSiteInfo runs.
				m_strRemoteSiteCulture = oValue;				
			}
			get
			{
				return m_strRemoteSiteCulture;
			}
		}

		public string LastDllError
		{
			get
			{
				return m_strLastDllError;
			}
		}

		public int LastHttpError
		{
			get
			{
				// Reads the static field, so it may reflect a request made through another
				// instance.
				return m_nLastHttpError;
			}
		}

		public string Host
		{
			get
			{
				// Parses the stored URL for the host shown in the authentication dialog; a
				// relative or malformed URL gives an empty string.
				try
				{
					Uri oUri = new Uri(m_strWebServerURL);
					return oUri.Host;
				}
				catch(UriFormatException)
				{
					return string.Empty;
				}
			}
		}

		public string UserName
		{
			set
			{
				string oValue = value;
				
				m_strUserName = oValue;				
			}
			get
			{
				// The getters prefer the static cache when DontStoreCredentials is on, but the
				// setters always write the instance fields.
				if (sm_bDontStoreCredentials)
					return sm_oCachedCredentials.UserName;
				else
					return m_strUserName;
			}
		}

		public bool DontStoreCredentials
		{
			set
			{
				bool oValue = value;
				// Write-only and static in effect; it changes credential handling for every
				// instance in the process.
				sm_bDontStoreCredentials = oValue;
			}
		}

		public string Password
		{
			set
			{
				string oValue = value;
				
				m_strPassword = oValue;				
			}
			get
			{
				if (sm_bDontStoreCredentials)
					return sm_oCachedCredentials.Password;
				else
					return m_strPassword;
			}
		}

        /// <summary>
        /// Returns the batches waiting for this site. Up to three attempts are made: an
        /// ACIServerException is logged and rethrown at once, and any other exception goes to
        /// HandleConnException, which resets the connection and rethrows after the last attempt.
        /// </summary>
        public IACIProperties GetBatchesToDownload()
		{
			int i = 0;
			IACIProperties oValue = null;

            using (KdbLog log = new KdbLog())
            {
                try
                {
                    // Throw away the ACI service name on each call to GetBatchesToDownload.
                    // This is necessary because a failover may have occurred since the last 
                    // call and we need to re-discover which ACI server is active.
					m_strACIService = "";
					
                    // Trace with three failures: i becomes 1, then 2, then 3, and
                    // HandleConnException rethrows at 3, so the loop ends through an exception
                    // rather than through its condition.
                    while (i < cm_nMaxTries)
                    {
                        try
                        {
                            ConnectACIService();
                            // The cast works on the ACIServerWrap instance created by
                            // ConnectACIService; site info is rebuilt on each attempt.
                            oValue = ((IACIClientV7)m_oACIService).
                                                     GetBatchesToDownload
                                                     (GetRemoteSiteInfo());
                            break;
                        }
                        catch (ACIServerException e)
                        {
                            log.Log((Exception)e);

                            // Server-generated exceptions should be returned to caller
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref i, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
            }

			return oValue;
        }

        /// <summary>
        /// Same retry pattern as GetBatchesToDownload; fetches one batch's properties, with setup
        /// data only when bWantSetupData is true.
        /// </summary>
        public IACIProperties GetBatchProperties(string strBatchGUID, bool bWantSetupData)
        {
            int i = 0;
            IACIProperties oValue = null;

            using (KdbLog log = new KdbLog())
            {
                try
                {
                    // Throw away the ACI service name on each call to GetBatchesToDownload.
                    // This is necessary because a failover may have occurred since the last 
                    // call and we need to re-discover which ACI server is active.
                    m_strACIService = "";

                    while (i < cm_nMaxTries)
                    {
                        try
                        {
                            ConnectACIService();
                            oValue = ((IACIClientV7)m_oACIService).
                                                     GetBatchProperties
                                                     (GetRemoteSiteInfo(), strBatchGUID, bWantSetupData);
                            break;
                        }
                        catch (ACIServerException e)
                        {
                            log.Log((Exception)e);

                            // Server-generated exceptions should be returned to caller
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref i, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
            }

            return oValue;
        }

        /// <summary>
        /// Reports a batch's download state to the server using the shared retry pattern; nothing
        /// is returned, so success means no exception.
        /// </summary>
        public void UpdateBatchDownloadStatus(string strBatchGUID, InProgressStateEnum eStatus)
        {
			int i = 0;

            using (KdbLog log = new KdbLog())
            {
                try
                {
                    // Throw away the ACI service name on each call to GetBatchesToDownload.
                    // This is necessary because a failover may have occurred since the last 
                    // call and we need to re-discover which ACI server is active.
					m_strACIService = "";
					
                    while (i < cm_nMaxTries)
                    {
                        try
                        {
                            ConnectACIService();
                            ((IACIClientV7)m_oACIService).
                                               UpdateBatchDownloadStatus(
                                               GetRemoteSiteInfo(),
                                               strBatchGUID, eStatus);
                            break;
                        }
                        catch (ACIServerException e)
                        {
                            log.Log((Exception)e);

                            // Server-generated exceptions should be returned to caller
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref i, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
            }
        }

        /// <summary>
        /// Uses the newer IACIClientV9SP2FP3 interface on the wrapper to record the final download
        /// status text for this site.
        /// </summary>
        public void UpdateLastDownloadComplete(string strStatus)
        {
            int i = 0;

            using (KdbLog log = new KdbLog())
            {
                try
                {
                    // Throw away the ACI service name on each call to GetBatchesToDownload.
                    // This is necessary because a failover may have occurred since the last 
                    // call and we need to re-discover which ACI server is active.
                    m_strACIService = "";

                    while (i < cm_nMaxTries)
                    {
                        try
                        {
                            ConnectACIService();
                            ((IACIClientV9SP2FP3)m_oACIService).
                                               UpdateLastDownloadComplete(
                                               GetRemoteSiteInfo(), strStatus);
                            break;
                        }
                        catch (ACIServerException e)
                        {
                            log.Log((Exception)e);

                            // Server-generated exceptions should be returned to caller
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref i, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
            }
        }

		/// <summary>
		/// Tells the server that a batch was deleted locally, again using the shared retry pattern.
		/// </summary>
		public void NotifyBatchRemotelyDeleted(string strBatchGUID)
		{
			int i = 0;

            using (KdbLog log = new KdbLog())
            {
                try
                {
                    // Throw away the ACI service name on each call to GetBatchesToDownload.
                    // This is necessary because a failover may have occurred since the last 
                    // call and we need to re-discover which ACI server is active.
					m_strACIService = "";
					
                    while (i < cm_nMaxTries)
                    {
                        try
                        {
                            ConnectACIService();
                            ((IACIClientV7)m_oACIService).
                                               NotifyBatchRemotelyDeleted(
                                               GetRemoteSiteInfo(),
                                               strBatchGUID);
                            break;
                        }
                        catch (ACIServerException e)
                        {
                            log.Log((Exception)e);

                            // Server-generated exceptions should be returned to caller
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref i, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
            }
        }

		/// <summary>
		/// Unlike the other calls, sends no site info; returns the value stored under strIndexValue
		/// in the named custom storage, or an empty string if no attempt completes.
		/// </summary>
		public string Lookup(string strCustomStorage, 
							 string strIndexValue)
		{
			string strLookupValue = string.Empty;
            using (KdbLog log = new KdbLog())
            {
                try
                {
                    m_strACIService = "";

                    int i = 0;
                    while (i < cm_nMaxTries)
                    {
                        try
                        {
							ConnectACIService();
							strLookupValue = ((Galtarix.ACIS.ACISInterface.IACIClientV7)
								m_oACIService).Lookup(strCustomStorage, strIndexValue);
							break;
                        }
                        catch (ACIServerException e)
                        {
                            log.Log((Exception)e);

                            // Server-generated exceptions should be returned to caller
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref i, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
                return strLookupValue;
            }
		}

		/// <summary>
		/// Checks a candidate URL without keeping it: the URL is swapped in, the config service is
		/// queried, and the old URL is restored in finally. The connection flag is not touched, so
		/// an existing proxy stays in use.
		/// </summary>
		public bool ValidateURL(string strURL)
		{
			bool oValue = false;
            string strOldURL = m_strWebServerURL;
			m_strWebServerURL = FixURL(strURL);
            // Starts from 200 so that a failure with no HTTP response leaves LastHttpError reading
            // OK.
            m_nLastHttpError = (int) HttpStatusCode.OK;
            using (KdbLog log = new KdbLog())
            {
                try
                {
                    GetACIService();
                    oValue = true;
                }
                catch (WebException e)
                {
                    log.Log((Exception)e);
                    // There is a response only when the server answered with an error status;
                    // timeouts and DNS failures leave the result false.
                    if (e.Response != null)
                    {
                        log.Assert(e.Response is HttpWebResponse, "Web exception response is not of type HttpWebResponse");
                        if (e.Response is HttpWebResponse)
                        {
                            HttpWebResponse oWebResponse = (HttpWebResponse)e.Response;
                            HttpStatusCode HTTPStatus = oWebResponse.StatusCode;
                            // Recorded so callers can tell a refused login or missing handler from
                            // an unreachable host.
                            m_nLastHttpError = (int)HTTPStatus;

                            // Consider the server as valid if the HTTP response is
                            // SERVICE_UNAVAILABLE or 601
                            if ((HTTPStatus == HttpStatusCode.ServiceUnavailable) || 
                                (HTTPStatus == (HttpStatusCode)601))
                            {
                                oValue = true;
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);
                    // Don't do anything, its not a valid URL.
                }
                finally
                {
                    m_strWebServerURL = strOldURL;
                }
                return oValue;
            }
		}

		/// <summary>
		/// Builds network credentials from an encrypted password. Any failure is logged and
		/// swallowed, which leaves m_oNetworkCredentials as it was before the call.
		/// </summary>
		public void UserAccountInfo(string strUserName, string strPassword)
		{
            using (KdbLog log = new KdbLog())
            {
                try
                {
					// With storage disabled, the arguments are ignored and the cached values from
					// ShowAuthDialog are used instead.
					if (sm_bDontStoreCredentials)
					{
						strUserName = sm_oCachedCredentials.UserName;
						strPassword = sm_oCachedCredentials.Password;
					}

                    // Record variables before the decrypt is done
                    log.LogVariable("UserName", strUserName);

                    // An empty name clears the stored credentials, so GetCredentials will use the
                    // process default credentials; a null name throws inside the try and is only
                    // logged.
                    if (strUserName.Equals(string.Empty))
                    {
                        UserName = string.Empty;
                        Password = string.Empty;
                        m_oNetworkCredentials = null;
                    }
                    else
                    {
                        // The caller passes the password in the form produced by
                        // EncryptDecrypt(..., true); it is decrypted here before it goes into
                        // NetworkCredential.
                        strPassword = EncryptDecrypt(strPassword, false);

                        string strDomain = string.Empty;
                        // Splits "DOMAIN\name" on the directory separator, which is '\' on
                        // Windows: "DOMAIN\name" gives domain "DOMAIN" and user "name", and a name
                        // with no separator gives an empty domain.
                        int nLocation = strUserName.IndexOf(Path.DirectorySeparatorChar);
                        if (!nLocation.Equals(-1))
                        {
                            strDomain = strUserName.Substring(0, nLocation);
                            strUserName = strUserName.Substring(nLocation + 1);
                        }

                        m_oNetworkCredentials = new NetworkCredential(strUserName, strPassword, strDomain);
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);
                }
            }
		}

		/// <summary>
		/// Downloads a server file into strLocalFile part by part and returns FileGetStatusEnum as
		/// an int: UnChanged unless at least one part was written, then Retrieved. strPath selects
		/// the legacy whole-file call; null or empty uses offset-based parts.
		/// </summary>
		public int GetFileFromPath(string strPath, 
									string strRelativeFilePath, 
									string strLocalFile, 
									string strTimeLocalFile)
        {
            FileGetStatusEnum eValue = FileGetStatusEnum.UnChanged;
            {
                long lStart;
                long lSize;
                DateTime dtmSavedFileTimeUTC = DateTime.MinValue;

                using (KdbLog log = new KdbLog())
                {
                    try
                    {
                        ACIClientFileHelper oFileHelper = new ACIClientFileHelper();

                        // Throw away the ACI service name on each call to GetBatchesToDownload.
                        // This is necessary because a failover may have occurred since the last 
                        // call and we need to re-discover which ACI server is active.
						m_strACIService = "";
						
                        // When a separate timestamp file exists, its write time is what the server
                        // compares with and what gets updated, not the data file's.
                        string strLocalFileTime = strLocalFile;

                        if (File.Exists(strTimeLocalFile))
                        {
                            strLocalFileTime = strTimeLocalFile;
                        }

                        // Converted to UTC because the server call takes the local file time in
                        // UTC.
                        DateTime dtmLocalFileTimeUTC = oFileHelper.GetFileLastWriteTime(strLocalFileTime)
															.ToUniversalTime();
                        lStart = 0;
                        lSize = 0;
                        dtmSavedFileTimeUTC = DateTime.MinValue;

                        while (true)
                        {
                            IACIFilePart oFile = GetFilePart(strPath, strRelativeFilePath,
                                                            dtmLocalFileTimeUTC, lStart);
                            // A null part means the server saw no change against the sent
                            // timestamp.
                            if (oFile == null)
                            {
                                // File has not been modified
                                break;
                            }

                            // lSize == 0 marks the first part of the current pass; its size and
                            // modified time become the reference for later parts.
                            if (lSize == 0)
                            {
                                lSize = oFile.Size;
                                dtmSavedFileTimeUTC = oFile.Modified;
                            }
                            else
                            {
                                // If the server file changed between parts, the parts already
                                // written cannot be combined with new ones, so the pass starts
                                // again at offset 0 and a message is logged.
                                if (lSize != oFile.Size ||
                                    dtmSavedFileTimeUTC != oFile.Modified)
                                {
                                    // The file size has changed so start over to be sure we
                                    // have a valid set of data
                                    lStart = 0;
                                    lSize = 0;
                                    string strMsg = (new AciNetClRes()).GetFormattedString(1007, strRelativeFilePath);
                                    LogExceptionToCaptureLog(new Exception(strMsg));
                                    continue;
                                }
                            }

                            // Only the first part of a pass is checked against the local file; if
                            // the helper's comparison returns false, the local timestamp is moved
                            // to the server's time and nothing is written.
                            if (lStart == 0)
                            {
                                if (oFileHelper.CompareAciServerFile(oFile, strLocalFileTime) == false)
                                {
                                    // The server time is UTC, so it is converted to local time
                                    // before SetLastWriteTime.
                                    File.SetLastWriteTime(strLocalFileTime, oFile.Modified.ToLocalTime());
                                    break;
                                }
                            }

                            oFileHelper.WriteAciFile(oFile, strLocalFile, lStart);
                            eValue = FileGetStatusEnum.Retrieved;

							// Example: a 250000-byte file served in 100000-byte parts writes at
							// offsets 0, 100000 and 200000, reaching 250000 and stopping; a
							// zero-size file stops after the first part.
							lStart += oFile.Contents.Length;

							if (lStart >= oFile.Size)
							{
								break;
							}
						}
					}
					catch(Exception e)
					{
                        log.Log(e);

						throw;
					}	
				}
			}

			return (int) eValue;
		}
	
		/// <summary>
		/// Fetches one part with the shared retry pattern but without its own logging; the caller
		/// has already cleared m_strACIService. Returns null when the server reports no change.
		/// </summary>
		private IACIFilePart GetFilePart(string strPath, 
										string strRelativeFilePath, 
										DateTime dtmExistingFileTimeUTC,
										long lStart)
		{
			int nRetry = 0;
			IACIFilePart part = null;
			
			while (nRetry < cm_nMaxTries)
			{
				try
				{
					ConnectACIService();

					// A non-empty path selects the legacy whole-file call; the result is wrapped
					// as a single part whose size equals its length, so the caller's loop ends
					// after one pass.
					if (strPath != null && strPath.Length > 0)
					{
						// Use this method for compatibility with legacy versions of ACI
						IACIFile oFile = ((IACIClientV7)m_oACIService).GetFileFromPath(GetRemoteSiteInfo(), strPath, strRelativeFilePath, dtmExistingFileTimeUTC);
						if (oFile != null)
						{	// FilePart is not supported, create a file floating in an ACIFilePart
							part = new ACIFilePart(oFile.Contents, oFile.Modified, oFile.Contents.Length);
						}
					}
					else
					{
						// Offset-based call on the IACIClientV8b interface; lStart is the byte
						// offset already written locally.
						part = ((IACIClientV8b)m_oACIService).GetFilePart(GetRemoteSiteInfo(), strRelativeFilePath, dtmExistingFileTimeUTC, lStart);
					}
				}
				catch(ACIServerException)
				{
					throw;
				}
				catch(Exception  e)
				{
					this.HandleConnException(ref nRetry, e);
					// HandleConnException rethrows once the retry count is used up, so continue
					// only runs while attempts remain.
					continue;
				}

				break;
			}
			return part;
		}

		public int GetFile(string strRelativeRemoteFileURL, 
			string strLocalFile, 
			string strTimeLocalFile)
		{
			// A null path makes GetFileFromPath use the offset-based part download.
			return this.GetFileFromPath(null, strRelativeRemoteFileURL, strLocalFile, strTimeLocalFile);
		}

		/// <summary>
		/// Queries the transfer state of a transaction ID, which must parse as a Guid, and returns
		/// ACITransferStatusEnum as an int.
		/// </summary>
		public int GetTidStatus(string strTid)
		{
			int		nRetry = 0;
            ACITransferStatusEnum eValue = 0;

            using (KdbLog log = new KdbLog())
            {
                try
                {
					// Throw away the ACI service name on each call to GetBatchesToDownload.
					// This is necessary because a failover may have occurred since the last 
					// call and we need to re-discover which ACI server is active.
					m_strACIService = "";
					
                    while (nRetry < cm_nMaxTries)
                    {
                        try
                        {
                            ConnectACIService();
							eValue = ((IACIClientV6)m_oACIService).GetTIDStatus(GetRemoteSiteInfo(), new Guid(strTid));
                            break;
                        }
                        catch(ACIServerException e)
                        {
                            log.Log((Exception)e);

							// If this tid does not exist then this site did not submit the original
							// request or this site no longer has package information on that submitted
							// transaction. Convert ACI Exception 8005 ERROR_TID_STATUS_UNCERTAIN into 
							// ACITransferStatusEnum.TIDDOESNOTEXIST so that it can be handled accordingly
							if ( ERROR_TID_STATUS_UNCERTAIN == e.Error )  
							{
								m_strLastDllError = e.Message;
								return (int) ACITransferStatusEnum.TIDDOESNOTEXIST;
							}
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref nRetry, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
            }
            return (int)eValue;
        }

        /// <summary>
        /// Sends an action request for a transaction ID with the shared retry pattern; every
        /// argument is logged first so failed requests can be traced.
        /// </summary>
        public int Action(int nActionID, string strTid, int nPriority, bool bInteractive, int nFileCacheID,
            ACIBatchRecord oBatchRec)
        {
            int nRetry = 0;
            ACITransferStatusEnum eValue = 0;

            using (KdbLog log = new KdbLog())
            {
                try
                {
                    log.LogVariable("ActionID", nActionID);
                    log.LogVariable("TID", strTid);
                    log.LogVariable("Priority", nPriority);
                    log.LogVariable("Interactive", bInteractive);
                    log.LogVariable("FileCacheID", nFileCacheID);

					// Throw away the ACI service name on each call to GetBatchesToDownload.
					// This is necessary because a failover may have occurred since the last 
					// call and we need to re-discover which ACI server is active.
					m_strACIService = "";
					
                    while (nRetry < cm_nMaxTries)
                    {
                        try
                        {
							ConnectACIService();
							// The current UTC time is sent with each attempt, and nActionID is
							// cast straight to ACIActionEnum without a range check.
							eValue = ((IACIClientV6)m_oACIService).
								Action(GetRemoteSiteInfo(),
									DateTime.UtcNow,
									(ACIActionEnum)nActionID,
									new Guid(strTid),
									nPriority,
									bInteractive,
									nFileCacheID,
									oBatchRec);
                            break;
                        }
                        catch (ACIServerException e)
                        {
                            log.Log((Exception)e);

                            // Server-generated exceptions should be returned to caller
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref nRetry, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
                return (int)eValue;
            }
        }

		/// <summary>
		/// Only sets the flag; the proxy is rebuilt on the next ConnectACIService, not here.
		/// </summary>
		public void ResetConnection()
		{
			using (new KdbLog())
			{
				m_bResetConnection = true;
			}
		}

		/// <summary>
		/// Example: nFileCache 3 sends a GET to "config.acis?config=cache&amp;filecache=3"; the
		/// reply text must be an integer, otherwise int.Parse throws. This call has no retry loop.
		/// </summary>
		public int GetFileCacheID(int nFileCache)
		{
			string sFileCacheURL = cm_strConfigHandlerName + "?config=cache" +
				"&filecache=" + nFileCache;
			return int.Parse(SubmitGetRequestToServer(sFileCacheURL));
		}

		/// <summary>
		/// Queries a server at another URL: the URL is swapped in for the duration and restored in
		/// finally. The connection is reset before the call and again afterwards so a proxy for one
		/// address is never reused for the other.
		/// </summary>
		public IACIRemoteInfo GetCentralSiteInfo(string strURL)
		{
            int nRetry = 0;
            IACIRemoteInfo oValue = null;

            string strOldURL = m_strWebServerURL;
            m_strWebServerURL = FixURL(strURL);

            using (KdbLog log = new KdbLog())
            {
                try
                {
					// Throw away the ACI service name on each call to GetBatchesToDownload.
					// This is necessary because a failover may have occurred since the last 
					// call and we need to re-discover which ACI server is active.
					m_strACIService = "";
					m_bResetConnection = true ;
                    while (nRetry < cm_nMaxTries)
                    {
                        try
                        {
                            ConnectACIService();
                            oValue = ((IACIClientV6)m_oACIService).
									GetCentralSiteInfo() ;
                            break;
                        }
                        catch (ACIServerException e)
                        {
                            log.Log((Exception)e);

                            // Server-generated exceptions should be returned to caller
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref nRetry, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
                finally
                {
					m_strWebServerURL = strOldURL;
					m_bResetConnection = true ;
                }
                return oValue;
            }
		}

		/// <summary>
		/// Changes a user's password with a single attempt and no retries. Server errors pass
		/// through unchanged; any other failure is logged to the capture log and wrapped in a
		/// localized message.
		/// </summary>
		public bool ChangeUser(string strUserID, string strOldPassword, string strNewPassword)
		{
            using (KdbLog log = new KdbLog())
            {
				// Throw away the ACI service name on each call to GetBatchesToDownload.
				// This is necessary because a failover may have occurred since the last 
				// call and we need to re-discover which ACI server is active.
				// No ACI service is available when Change User is executed so just setting
				// the value to "".  Initialization when ConnectACIService is called will
				// take care of setting the value.
				m_strACIService = "";
				try
				{
					ConnectACIService();
					return ((IACIClientV6)m_oACIService).
							ChangeUser( GetRemoteSiteInfo(), strUserID, strOldPassword, strNewPassword );

				}
				catch (Exception e)
				{
					// Log exception to capture log
					log.Log(e);

					// If exception has an ace thrown code (ACIServerException), then we want to let it proceed as normal
					if(!(e is ACIServerException))
					{
						LogExceptionToCaptureLog(e);
						// The original exception is kept as the inner exception so the connection
						// error can still be seen.
						string strErrorMessage = DorvolinResourceManager.ReplaceProductTokens(new AciNetClRes().GetString("IDS_1000"));
						throw new Exception(strErrorMessage, e);
					}

					throw;
				}
			}
		}

		/// <summary>
		/// Single attempt with no retry loop; nChallenge is passed by reference, and the server's
		/// updated value is returned through it.
		/// </summary>
		public string UseVolumeActivations(string strOldActivation, string strNewActivation, ref int nChallenge)
		{
			string strVolumeActivationResponses = "";
            using (KdbLog log = new KdbLog())
            {
                // Throw away the ACI service name on each call to GetBatchesToDownload.
                // This is necessary because a failover may have occurred since the last 
                // call and we need to re-discover which ACI server is active.
                m_strACIService = "";
				try
				{
					ConnectACIService();
					strVolumeActivationResponses = ((IACIClientV6)m_oACIService).
						UseVolumeActivations(GetRemoteSiteInfo(), strOldActivation, strNewActivation, 
						ref nChallenge);

				}
				catch (Exception e)
				{
					log.Log(e);
					throw;
				}
            }
            return strVolumeActivationResponses;
		}

		/// <summary>
		/// Runs UseVolumeActivations against another URL. The reset before the call makes it
		/// connect to that URL, and the reset in finally makes the next call reconnect to the
		/// restored one.
		/// </summary>
		public string UseVolumeActivationsAtNewSite(string strURL, string strOldActivation, string strNewActivation, ref int nChallenge)
		{
            using (new KdbLog())
            {
                string strOldURL = m_strWebServerURL;

                try
                {
					m_strWebServerURL = FixURL(strURL);
					m_bResetConnection = true; 
                    return UseVolumeActivations(strOldActivation, strNewActivation, ref nChallenge);
                }
                finally
                {
                    m_strWebServerURL = strOldURL;
					m_bResetConnection = true;
                }
            }
		}

		/// <summary>
		/// Fetches the feature activation response with the shared retry pattern; nChallenge is
		/// updated by reference as in UseVolumeActivations.
		/// </summary>
		public string GetFeatureActivation(ref int nChallenge)
		{
			int nRetry = 0;
			string strVolumeActivationResponses = "";

            using (KdbLog log = new KdbLog())
            {
                try
                {
					// Throw away the ACI service name on each call to GetBatchesToDownload.
					// This is necessary because a failover may have occurred since the last 
					// call and we need to re-discover which ACI server is active.
					m_strACIService = "";
                    while (nRetry < cm_nMaxTries)
                    {
                        try
                        {
                            ConnectACIService();
                            strVolumeActivationResponses = ((IACIClientV6)m_oACIService).
											   GetFeatureActivation(
											   GetRemoteSiteInfo(),
											   ref nChallenge);
                            break;
                        }
                        catch (ACIServerException e)
                        {
                            log.Log((Exception)e);

                            // Server-generated exceptions should be returned to caller
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref nRetry, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
            }

            return strVolumeActivationResponses;
		}

		/// <summary>
		/// Fetches admin data newer than nAcisAdminRevision, sending the current UTC time, with the
		/// shared retry pattern.
		/// </summary>
		public IACIProperties GetAdminData(int nAcisAdminRevision)
		{
			IACIProperties oValue = null;
            int nRetry = 0;

            using (KdbLog log = new KdbLog())
            {
                try
                {
					// Throw away the ACI service name on each call to GetBatchesToDownload.
					// This is necessary because a failover may have occurred since the last 
					// call and we need to re-discover which ACI server is active.
					m_strACIService = "";
                    while (nRetry < cm_nMaxTries)
                    {
                        try
                        {
                            ConnectACIService();
							oValue = ((IACIClientV6)m_oACIService).GetAdminData(GetRemoteSiteInfo(), nAcisAdminRevision, DateTime.UtcNow);
                            break;
                        }
                        catch (ACIServerException e)
                        {
                            log.Log((Exception)e);

                            // Server-generated exceptions should be returned to caller
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref nRetry, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
            }

			return oValue;
		}

		/// <summary>
		/// Asks the server whether a batch definition is published, through the IACIClientV9 method
		/// HasPublishedBatchDef2.
		/// </summary>
		public bool HasPublishedBatchDef(string strBatchDefGUID)
		{
			int nRetry = 0;
			bool bPublished = false;

            using (KdbLog log = new KdbLog())
            {
                try
                {
					// Throw away the ACI service name on each call to GetBatchesToDownload.
					// This is necessary because a failover may have occurred since the last 
					// call and we need to re-discover which ACI server is active.
					m_strACIService = "";
                    while (nRetry < cm_nMaxTries)
                    {
                        try
                        {
                            ConnectACIService();
                            bPublished = ((IACIClientV9)m_oACIService).
											   HasPublishedBatchDef2(
												GetRemoteSiteInfo(),
											   strBatchDefGUID);
                            break;
                        }
                        catch (ACIServerException e)
                        {
                            log.Log((Exception)e);

                            // Server-generated exceptions should be returned to caller
                            throw;
                        }
                        catch (Exception e)
                        {
                            HandleConnException(ref nRetry, e);
                        }
                    }
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
            }

            return bPublished;
		}

		/// <summary>
		/// Downloads scan profile files into an existing local folder and returns
		/// ACITransferStatusEnum as an int. Unlike most calls, it does not clear m_strACIService,
		/// so it reuses the last discovered service.
		/// </summary>
		public int GetScanProfileFiles(string strScanSourceFolderName, string strLocalFolderPath)
		{
			ACITransferStatusEnum eValue = 0;

			using (KdbLog log = new KdbLog())
			{
				try
				{
					// Checked before any network traffic so a bad target folder fails quickly.
					if (false == Directory.Exists(strLocalFolderPath))
						throw new DirectoryNotFoundException("GetScanProfileFiles strLocalFolderPath");

					int nRetry = 0;
					IACIProperties sourceFiles = null;

					while (nRetry < cm_nMaxTries)
					{
						try
						{
							ConnectACIService();
							sourceFiles = ((IACIClientV8)m_oACIService).GetScanProfileFiles(strScanSourceFolderName);
							break;
						}
						catch(ACIServerException e)
						{
							log.Log((Exception)e);

							// Server-generated exceptions should be returned to caller
							throw;
						}
						catch (Exception e)
						{
							HandleConnException(ref nRetry, e);
						}
					}

					// Create the files
					if (null != sourceFiles)
					{
						for (int i = 0; i < sourceFiles.Count; i++)
						{
							ACIProperties entry = (ACIProperties)sourceFiles.GetValue(i);
							string			sFileName = (string) entry["File Path"];
							byte []			sourceBytes = (byte []) entry["File Contents"];

							// Must write as binary.
							if (null != sourceBytes && null != sFileName)
							{
								// Only the final name part of the server path is kept:
								// "profiles\scan\a.xml" becomes "<folder>\a.xml", and two entries
								// with the same name leave the last one written.
								string fileName = Path.Combine(strLocalFolderPath, Path.GetFileName(sFileName));
								// FileMode.Create replaces an existing file of the same name.
								using (FileStream fs = new FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.None))
								{
									using (BinaryWriter bw = new BinaryWriter(fs))
									{
										bw.Write(sourceBytes);
									}
								}
							}
						}

						eValue = ACITransferStatusEnum.Success;
					}
					else
					{
						eValue = ACITransferStatusEnum.ErrorNoFileData;
					}
				}
				catch (Exception e)
				{
					log.Log(e);

					throw;
				}	
			}

			return (int)eValue;
		}

		#endregion Properties

		#region Private Methods

		/// <summary>
		/// An empty service name asks the config handler for the default active service.
		/// </summary>
		private string GetACIService()
		{
			return GetACIService("");
		}

		/// <summary>
		/// Example: "Svc1" produces "config.acis?config=service&amp;service=Svc1", and an empty
		/// string produces "config.acis?config=service". The reply body is returned as the service
		/// path.
		/// </summary>
		private string GetACIService(string strACIService)
		{
			string strValue = null;

			if (strACIService.Length == 0)
			{
				strValue = cm_strConfigHandlerName + "?config=service";
			}
			else
			{
				strValue = cm_strConfigHandlerName + "?config=service" + "&service=" +
					strACIService;
			}
			return SubmitGetRequestToServer(strValue);
		}

		/// <summary>
		/// Rebuilds the remoting proxy only when a reset is pending. Order matters: the service
		/// path is looked up over HTTP first, the proxy URI is built from it, and then credentials,
		/// certificate and timeout are placed on the proxy's channel sink before any call uses it.
		/// </summary>
		private void ConnectACIService()
		{
            using (KdbLog log = new KdbLog())
            {
                if (m_bResetConnection)
                {
                    IACIServer oACIService = null;
                    string strACIServicePath = GetACIService(m_strACIService);
                    // Stored so the next lookup asks the config handler for the same service by
                    // name.
                    m_strACIService = strACIServicePath;

					strACIServicePath = string.Format("{0}service.acis?uri={1}/IACIServer", m_strWebServerURL, strACIServicePath);
                    log.LogVariable("strServiceUri", strACIServicePath);

					m_nLastHttpError = (int) HttpStatusCode.OK;
					try
					{
						oACIService = (IACIServer)RemotingServices.Connect(typeof(IACIServer), strACIServicePath);

						// RemotingServices.Connect will not actually make a connection to the remote object,
						// so any error we get will reflect somewhere between not being able to connect
						// to the remote Object, and a failure to be able to list the properties of the 
						// remote object.
						IDictionary propBag = ChannelServices.GetChannelSinkProperties(oACIService);
                        if (m_oX509Certificate2 != null)
                        {
							X509Certificate2Collection oX509Certificate2Collection = new X509Certificate2Collection();
							oX509Certificate2Collection.Add(m_oX509Certificate2);
                            propBag["clientcertificates"] = oX509Certificate2Collection;
                        }

                        propBag["credentials"] = GetCredentials(strACIServicePath);
						propBag["preauthenticate"] = "True";
						// The timeout is in milliseconds: the default 90 s per attempt becomes
						// 90000.
						propBag["timeout"] = (int) TimeSpan.FromSeconds(GetWebConnectTimeout()).TotalMilliseconds;
								  
					}
					catch (WebException e)
					{
						HttpWebResponse httpStatus =  (HttpWebResponse)e.Response;
						if (httpStatus != null)
							m_nLastHttpError = (int) httpStatus.StatusCode;
						log.Log(e);
						throw;
					}
					catch (Exception e)
					{
						log.Log(e);
						throw; 
					}
                    // The wrapper is created once and kept; only its inner proxy changes. If
                    // connecting throws, the flag stays set and the next attempt rebuilds the
                    // proxy.
                    if (m_oACIService == null)
                        m_oACIService = new ACIServerWrap();

                    ((ACIServerWrap)m_oACIService).ACIService = oACIService;
                    m_bResetConnection = false;
                }
            }
		}

		/// <summary>
		/// Builds the site description sent with most service calls; an empty culture is filled in
		/// once from the current thread culture and then kept.
		/// </summary>
		private ACIRemoteInfoV8 GetRemoteSiteInfo()
		{
            ACIRemoteInfoV8 oRemoteInfo = null;
            using (KdbLog log = new KdbLog())
            {
                try
                {
                    if (m_strRemoteSiteCulture.Length == 0)
                    {
                        m_strRemoteSiteCulture = CultureInfo.CurrentCulture.ToString();
                    }

                    oRemoteInfo = new ACIRemoteInfoV8(m_strSiteName,
                        m_oSiteGuid, m_nSiteID, m_strStationID, m_strACVersion,
                        m_nBatchSchemaVersion, m_nBatchCatSchemaVersion, m_strRemoteSiteCulture,
                        m_oPrimarySiteGuid);
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
                return oRemoteInfo;
            }
		}

		/// <summary>
		/// Logs the 1-based attempt number and the failure, forces a reconnect, and increments the
		/// caller's counter. With cm_nMaxTries 3, the third failure (count reaching 3) rethrows the
		/// connection exception.
		/// </summary>
		private void HandleConnException(ref int nRetry, Exception oConnExeception)
		{
            using (KdbLog log = new KdbLog())
            {
                try
                {
                    log.LogVariable("Retry", nRetry + 1);
                    log.Log(oConnExeception);

                    ResetConnection();
                    nRetry++;
                    if (nRetry > cm_nMaxTries - 1)
                        throw (oConnExeception);
                }
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
            }
		}

		private string FixURL(string strURL)
		{
            if (String.IsNullOrEmpty(strURL))
            {
                return strURL;
            }
            else
            {
                return Regex.Replace(strURL, "/$", "") + "/";
            }
		}

		/// <summary>
		/// Asks the upload handler to remove a server-side upload folder with a POST that has no
		/// body; the delete header, cache ID and folder path travel as headers. The HTTP status is
		/// recorded on failure.
		/// </summary>
		private void DeleteFolder(string strFolderName, int nCacheID)
		{
            using (KdbLog log = new KdbLog())
            {
                try
                {
					// Not every web transaction will set the HTTP status, so set ot 200 (OK) before sending.
					// Nothing bad happens in cases where there is no response to a web request.
					m_nLastHttpError = (int) HttpStatusCode.OK;
					StringDictionary oHeaders = new StringDictionary();
					oHeaders.Add(cm_strHeaderNameFileCache, cm_strHeaderValueFileCacheDelete);
					oHeaders.Add(cm_strHeaderNameACIUpload, nCacheID.ToString());
					oHeaders.Add(cm_strHeaderNameTID, strFolderName);
					HttpWebRequest oWebRequest = CreateAcisWebRequest(cm_strUploadHandlerName, "POST", oHeaders);
					oWebRequest.ContentType = "application/x-www-form-urlencoded";
					oWebRequest.ContentLength = 0;
					if (m_oX509Certificate2 != null)
                    {
                       oWebRequest.ClientCertificates.Add(m_oX509Certificate2);
                    }
                    HttpWebResponse oWebResponse = (HttpWebResponse)oWebRequest.GetResponse();
                    oWebResponse.Close();
					
				}
				catch (WebException e)
				{
					HttpWebResponse httpStatus =  (HttpWebResponse)e.Response;
					if (httpStatus != null)
					{
						m_nLastHttpError = (int)httpStatus.StatusCode;
						// The error response is closed to release its connection; its status has
						// already been copied.
						httpStatus.Close();
					}
					log.Log(e);
					throw;
				}
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
            }
		}

		/// <summary>
		/// Uploads one file with a POST whose headers name the cache ID and the path
		/// transaction/fileName, then reads and discards the response. The HTTP status of a failure
		/// is kept in m_nLastHttpError.
		/// </summary>
		private void FilePost(string strSourcePath,
								string strFileName,
								string strTransactionGUID,
								int nCacheID)
		{
            using (KdbLog log = new KdbLog())
            {
                try
                {
					// Not every web transaction will set the HTTP status, so set ot 200 (OK) before sending.
					// Nothing bad happens in cases where there is no response to a web request.
					m_nLastHttpError = (int) HttpStatusCode.OK;

					// Now add headers
					StringDictionary oHeaders = new StringDictionary();
					oHeaders.Add(cm_strHeaderNameFileCache, cm_strHeaderValueFileCacheUpload);
					oHeaders.Add(cm_strHeaderNameACIUpload, nCacheID.ToString());
					oHeaders.Add(cm_strHeaderNameTID, strTransactionGUID + "/" + strFileName);
					
					// Setup the Web Reqeust
                    HttpWebRequest oWebRequest = CreateAcisWebRequest(cm_strUploadHandlerName, "POST", oHeaders);
					oWebRequest.ContentType = "application/x-www-form-urlencoded";
					oWebRequest.ContentLength = 0;
					if (m_oX509Certificate2 != null)
                    {
                        oWebRequest.ClientCertificates.Add(m_oX509Certificate2);
                    }

					// Buffering the body lets HttpWebRequest resend it if the server answers with
					// an authentication challenge.
					oWebRequest.AllowWriteStreamBuffering = true;

					// Open up a file stream
					FileInfo oFileInfo = new FileInfo(strSourcePath);
					// Content length must match the bytes CopyStream writes; the file is read from
					// its start to its end.
					oWebRequest.ContentLength = oFileInfo.Length;
					using (Stream oFileStream = oFileInfo.Open(FileMode.Open, FileAccess.Read))
					{
						// Get our request stream
						using (Stream oRequestStream = oWebRequest.GetRequestStream())
						{
							// Copy the stream
							CopyStream(oFileStream, oRequestStream);
						}
					}

					// Process the http response
                    HttpWebResponse oWebResponse = (HttpWebResponse)oWebRequest.GetResponse();
                    oWebResponse.Close();
				}
				catch (WebException e)
				{
					HttpWebResponse httpStatus =  (HttpWebResponse)e.Response;
					if (httpStatus != null)
					{
						m_nLastHttpError = (int)httpStatus.StatusCode;
						httpStatus.Close();
					}
					log.Log(e);
					throw;					
				}
				catch (Exception e)
				{
					log.Log(e);
					throw;
				}
			}
		}

		// This routine copies a file or folder to the server
		public void FilePut(string strSourceFile, 
			string strTransactionGUID, 
			int nFileCacheID,
			bool bDialogsVisible)
		{
            // Wraps one source path in a list and uploads it through FilesPut. A WebException is
            // first checked for a server too old for this upload, which throws a clearer error;
            // otherwise the original exception is rethrown.
            using (KdbLog log = new KdbLog())
            {
                try
                {
					ArrayList aList = new ArrayList();
					aList.Add( strSourceFile );
					FilesPut( aList, strTransactionGUID, nFileCacheID, bDialogsVisible );
				}
                catch (WebException e)
                {
                    log.Log(e);
                    CheckVersionCompatibilityError(e);
                    throw;  // rethrow exception now that it is logged
                }
                catch (Exception e)
                {
                    log.Log(e);
                    throw;
                }

			}
		}

        /// <summary>
        /// On 405 Method Not Allowed, asks the server for its component version; a major version
        /// below 8 replaces the error with a localized incompatibility message. That version query
        /// is itself a request and can throw.
        /// </summary>
        private void CheckVersionCompatibilityError(WebException oWebException)
        {
            HttpWebResponse oHttpWebResponse = (HttpWebResponse)oWebException.Response;
            if (oHttpWebResponse != null)
            {
                HttpStatusCode HTTPStatus = oHttpWebResponse.StatusCode;
                if (HTTPStatus.Equals(HttpStatusCode.MethodNotAllowed) &&
                    (this.GetWebServerComponentVersion() < cm_nMinCompatibleACISVersion))
                {
                    AciNetClRes oResMgr = new AciNetClRes();
                    string strErrorMessage = DorvolinResourceManager.ReplaceProductTokens
                                   (oResMgr.GetString("IDS_1006"));
                    throw (new Exception(strErrorMessage, oWebException));
                }
            }
        }
		
		/// <summary>
		/// Uploads each source folder in turn. With a dialog, a progress form is created, its
		/// handlers are subscribed to the upload events, and FileCopyPut is handed to the form's
		/// ShowDialog; without one, FileCopyPut runs on the caller's thread. After each source, any
		/// captured failure is rethrown.
		/// </summary>
		public void FilesPut( ArrayList	oFileList,
							  string	strTransactionGUID, 
							  int		nFileCacheID,
							  bool		bDialogVisible)
		{
            using (KdbLog log = new KdbLog())
            {
				ACISfrmFileCopy.UpdateProgessEventHandler oUpdateProgressCallback = null;	// delegates
				ACISfrmFileCopy.UpdateFileUploadHandler oUpdateFileCallback = null;
					
				try
				{
                    m_strCurrentTransactionGUID = strTransactionGUID;
                    m_nCurrentFileCacheID = nFileCacheID;
                    // Cleared once for the whole list, so a cancel during one source also stops
                    // the sources after it.
                    m_bFileCopyDialogCancel = false;

                    foreach (string oSourceFilePath in oFileList) 
                    {
						m_strCurrentSourceFile = oSourceFilePath;

                        if (bDialogVisible)
                        {
							// m_frmFileCopy and the local both refer to this form, so the cancel
							// handler and event callbacks go to the dialog being shown.
							using (ACISfrmFileCopy oFormFileCopy = m_frmFileCopy = new ACISfrmFileCopy())
							{
								m_frmFileCopy.CancelEvent += new EventHandler(OnFileCopyDialogCancel);

								oUpdateProgressCallback = new ACISfrmFileCopy.UpdateProgessEventHandler(m_frmFileCopy.OnUpdateProgress);
								UpdateProgressEvent += oUpdateProgressCallback;

								oUpdateFileCallback = new ACISfrmFileCopy.UpdateFileUploadHandler(m_frmFileCopy.OnUpdateFile);
								UpdateFileEvent += oUpdateFileCallback;
										
								// Initialize the Progress Bar
								m_frmFileCopy.ProgressBarValue = 0;
								// Example: a folder with two files and a subfolder with three
								// files gives a progress maximum of 5, one step per uploaded file.
								m_frmFileCopy.ProgressBarMaxValue = this.FileCount(m_strCurrentSourceFile);

								// This ACI client should always be in a 'put' mode
								m_frmFileCopy.MainStatus = (new AciNetClRes()).GetString("IDS_1001");

								m_frmFileCopy.ShowDialog(new ThreadStart(FileCopyPut));
								UpdateProgressEvent -= oUpdateProgressCallback;
								UpdateFileEvent -= oUpdateFileCallback;
							}
                        }
                        else
                        {
                            this.FileCopyPut();
                        }

                        // FileCopyPut catches everything, so upload errors and cancellations reach
                        // the caller only through this field.
                        if (m_exFileCopyException != null) 
						{
							// If the user canceled the file action, it will be recorded here
							throw (m_exFileCopyException);
						}
					}
						
				}
				catch (Exception e)
				{
                        log.Log(e);

                        throw;
                }
				finally
				{
					// Cleared in finally so a failure is never carried into the next upload;
					// removing the callbacks again here also covers paths that threw before the
					// in-loop unsubscribe.
					m_exFileCopyException = null;

					// Delegates are generated with += to add/subscribe to events
					// To remove/unsubscribe to events we must use -=
					UpdateProgressEvent -= oUpdateProgressCallback;	// delegates
					UpdateFileEvent -= oUpdateFileCallback;
				}
			}
		}

		/// <summary>
		/// Only sets the flag; the upload stops after the file that is currently being sent
		/// finishes.
		/// </summary>
		internal void OnFileCopyDialogCancel(object sender, EventArgs e)
		{
			m_bFileCopyDialogCancel = true;
		}

		/// <summary>
		/// Posts every file under strSourcePath, files first and then each subfolder recursively,
		/// with the subfolder name appended to the server path. Example: base "{G}/T" with a.txt
		/// and sub\b.txt posts "{G}/T/a.txt" and then "{G}/T/sub/b.txt".
		/// </summary>
		private void POSTFilesPut(string	strSourcePath,
									string	strTransactionGUID,
									int		nCacheID)
		{
            using (KdbLog log = new KdbLog())
            {
                try
                {
					// Start with the files in this directory
					DirectoryInfo oDirInfo = new DirectoryInfo(strSourcePath);
					foreach (FileInfo oFile in oDirInfo.GetFiles())
					{
						// Update the dialog
						if (UpdateFileEvent != null)
						{
							UpdateFileEvent(oFile.Name);
						}

						// Copy the file			
						FilePost(oFile.FullName, oFile.Name, strTransactionGUID, nCacheID); 

						// Update the progress
						if (UpdateProgressEvent != null)
						{
							UpdateProgressEvent();
						}
						
						// Check the clients dialog selection
                        Thread.Sleep(0);
						// Checked after each file completes; Thread.Sleep(0) yields so the dialog
						// thread can set the flag.
						if (m_bFileCopyDialogCancel == true)
						{
							AciNetClRes oResMgr = new AciNetClRes();
							throw (new Exception(oResMgr.GetString("IDS_1003")));
						}
					}

					// Next to the directories
					foreach (DirectoryInfo oDir in oDirInfo.GetDirectories())
					{	
						// The transaction GUID has to have a / separator not a \ seperator
						POSTFilesPut(oDir.FullName, strTransactionGUID + "/" + oDir.Name, nCacheID);
					}

				}
				catch (Exception e)
				{
					log.Log(e);
					// Set again at each recursion level as the exception moves up; the value is
					// the same exception each time.
					m_exFileCopyException = e;

					throw;
				}
            }
		}
	
		/// <summary>
		/// Upload entry point that takes no arguments, so it can run as a ThreadStart. The server
		/// folder is "&lt;SiteGuid&gt;/&lt;transaction GUID&gt;"; on failure the error is kept in
		/// m_exFileCopyException instead of being thrown.
		/// </summary>
		internal void FileCopyPut()
		{
            using (KdbLog log = new KdbLog())
            {
                try
				{
					POSTFilesPut( m_strCurrentSourceFile, SiteGuid + "/" + m_strCurrentTransactionGUID, m_nCurrentFileCacheID );
				}
				catch (Exception e)
				{
					// If we have a 409 http error(successful upload but error temporarily moving to final destination)
					// we don't want to delete the TID. Otherwise delete of the TID should be 
					// tried as part of cleanup.
					if(!m_nLastHttpError.Equals((int)HttpStatusCode.Conflict))
					{
						try
						{
							DeleteFolder(SiteGuid + "/" + m_strCurrentTransactionGUID, m_nCurrentFileCacheID);
						}
						catch(Exception)
						{
						}
					}
					log.Log(e);
					m_exFileCopyException = e;
				}
			}
		}

        /// <summary>
        /// Counts files recursively, matching the one progress step per file that POSTFilesPut
        /// raises. A missing path throws DirectoryNotFoundException from GetFiles.
        /// </summary>
        private int FileCount(string strFilePath)
        {
            int nFileCount = 0;

            // First count up files in the this directory object
            DirectoryInfo oRootDir = new DirectoryInfo(strFilePath);
            nFileCount = nFileCount + oRootDir.GetFiles().Length;

            // Next iterate through the sub-directories
            foreach (DirectoryInfo oDirInfo in oRootDir.GetDirectories())
            {
                nFileCount = nFileCount + this.FileCount(oDirInfo.FullName);
            }

            return nFileCount;
        }

		private static void CopyStream(Stream oInputStream, Stream oOutputStream)
		{
			byte[] bBuffer = new byte[cm_nStreamCopyBufferSize];
			int bytesRead = 0;

			// Read returns 0 only at end of stream, so partial reads are written at their actual
			// length.
			while ((bytesRead = oInputStream.Read(bBuffer, 0, cm_nStreamCopyBufferSize)) > 0)
			{
				oOutputStream.Write(bBuffer, 0, bytesRead);
			}
		}

		public int GetWebServerComponentVersion()
		{
			// The format of the status returned will be something like
			// 'ACIComponent version:8.2.3' so we parse it splitting by : and . and take the major version
			string sRequest = cm_strConfigHandlerName + cm_strCheckACIComponentVersion;
            string versionStatus = SubmitGetRequestToServer(sRequest);
            // Example: "ACIComponent version:8.2.3" splits into at most three parts, "ACIComponent
            // version", "8" and "2.3", so 8 is returned; a reply with no ':' or '.' leaves no
            // second element and throws.
            string version = versionStatus.Split(new char[] { ':', '.' }, 3)[1];
            return int.Parse(version);
		}

		/// <summary>
		/// Checks whether the config service answers within the connect-site timeout (5 s by
		/// default). Returns true if the ping thread finished in time and false otherwise; an
		/// unexpected error from the thread is rethrown here. The thread is interrupted in finally
		/// whether or not it finished.
		/// </summary>
		public bool PingWebServer()
		{
			Thread oPingThread = null;

			try
			{
				ThreadParam oThreadParam = new ThreadParam();

				oPingThread = new Thread(new ParameterizedThreadStart(PingLoop));
				oPingThread.Start(oThreadParam);

				// Join returns true when the thread ended before the timeout; a timeout of 0
				// returns at once unless the thread has already ended.
				bool bIsInterrupted = oPingThread.Join(TimeSpan.FromSeconds(GetConnectSiteTimeout()));

				if (oThreadParam.Exception != null)
					throw oThreadParam.Exception;
				
				return bIsInterrupted;
			}
			finally
			{
				if (oPingThread != null)
				{
					oPingThread.Interrupt();
				}
			}
		}

		/// <summary>
		/// Runs on the ping thread: it retries the service lookup every millisecond until one
		/// succeeds, swallowing WebException. An interrupt from PingWebServer ends the loop
		/// quietly, and any other error is handed back through ThreadParam.
		/// </summary>
		private void PingLoop(object oThreadParam)
		{
			try
			{
				((ThreadParam)oThreadParam).Clear();

				while (Thread.CurrentThread.ThreadState != (ThreadState.StopRequested | ThreadState.AbortRequested))
				{
					try
					{
						GetACIService();
						return;
					}
					catch (WebException)
					{
					}

					Thread.Sleep(1);
				}
			}
			catch (ThreadInterruptedException)
			{
			}
			catch (Exception e)
			{
				((ThreadParam)oThreadParam).Exception = e;
			}
		}

		/// <summary>
		/// Shows the credential dialog for the current host. On OK, the name and the encrypted
		/// password are stored both on this instance and in the static cache, so later
		/// UserAccountInfo calls can decrypt them.
		/// </summary>
		public bool ShowAuthDialog(int nHwndParent)
		{
			using (ACISfrmAuthenticationInfo oCredentials = new ACISfrmAuthenticationInfo())
            {
                oCredentials.CentralSiteHostName = this.Host;
                DialogResult result = oCredentials.ShowCredentialDialog(nHwndParent);
                if (result.Equals(DialogResult.OK))
                {
                    this.UserName = oCredentials.UserName;
                    this.Password = EncryptDecrypt(oCredentials.Password, true);
					sm_oCachedCredentials.UserName = oCredentials.UserName;
					sm_oCachedCredentials.Password = EncryptDecrypt(oCredentials.Password, true);
					return true;
                }
                else
                {
                    return false;
                }
            }

        }

		/// <summary>
		/// Encrypts or decrypts a string through ACConfigUtil with the fixed key argument; the mode
		/// is chosen from the flag, and the utility's result is returned as is.
		/// </summary>
		private string EncryptDecrypt(string strTarget, bool bEncryptFlag)
		{
			ACConfigUtil acUtil = new ACConfigUtil();
			string strReturn = null;
			int nMode;

			if (bEncryptFlag)
				nMode = ((int) AC_CONFIG_UTIL_Enc_Mode.ENCRYPT);
			else
				nMode = ((int) AC_CONFIG_UTIL_Enc_Mode.DECRYPT);

			strReturn = acUtil.ACUtilExtended(nMode, cm_strInit, strTarget);

			return strReturn;
		}

		/// <summary>
		/// Copies an exception's source, message and stack trace into the capture log; any failure
		/// while logging is swallowed so it cannot hide the error being reported.
		/// </summary>
		private void LogExceptionToCaptureLog(Exception oException)
		{
			try
			{
				CaptureLog oLog = new CaptureLog();
				oLog.LogError(oException.Source, 0, 0, 0, 0, 0, oException.Message, "", oException.StackTrace);
			}
			catch (Exception)
			{
			}		
		}

		private string ParseHostFromURL(string strURL)
		{
			string strNoHttpURL = strURL;
			int nLocationOfHttp = strURL.IndexOf("//");
			if (nLocationOfHttp.Equals(-1))
			{
				return string.Empty;
			}
			strNoHttpURL = strURL.Substring(nLocationOfHttp + 2);
			if (strNoHttpURL.Equals(string.Empty))
			{
				return string.Empty;
			}
			int nLocationOfPort = strNoHttpURL.IndexOf(":");
			if (nLocationOfPort == -1)
			{
				// Not port in url, trying search for path end
				nLocationOfPort = strNoHttpURL.IndexOf("/");
			}
			if (nLocationOfPort == -1)
			{
				return string.Empty;
			}
			return strNoHttpURL.Substring(0, nLocationOfPort);
		}

		#endregion Private Methods
		#region Web Methods

		/// <summary>
		/// With explicit credentials, registers them for both Basic and Negotiate under the service
		/// URI prefix, so either challenge can be answered; otherwise returns the process default
		/// credentials.
		/// </summary>
		private ICredentials GetCredentials(string strServiceUri)
		{
			if (null != m_oNetworkCredentials)
			{
				CredentialCache oCache = new CredentialCache();
				
				// Add the same user name and password as Basic and Negotiate
				oCache.Add(new Uri(strServiceUri), cm_authMethodBasic, m_oNetworkCredentials);
				oCache.Add(new Uri(strServiceUri), cm_authMethodNegotiate, m_oNetworkCredentials);
				return oCache;
			}
			else
			{
				return CredentialCache.DefaultCredentials;
			}
		}

		private HttpWebRequest CreateAcisWebRequest(string strWebServerPath, 
			string strMethod, 
			StringDictionary oHeaders)
		{
			// The path is appended to the normalised base URL, so it must not start with '/'.
			string strRequestUri = m_strWebServerURL + strWebServerPath;
			HttpWebRequest oWebRequest = (HttpWebRequest)WebRequest.Create(strRequestUri);
			oWebRequest.Method = strMethod;
			if (m_oX509Certificate2 != null)
            {
                oWebRequest.ClientCertificates.Add(m_oX509Certificate2);
            }

			// Credentials are keyed to this request's absolute URI.
			oWebRequest.Credentials = GetCredentials(oWebRequest.RequestUri.AbsoluteUri);
			oWebRequest.PreAuthenticate = true;
			// Timeout in milliseconds from GetWebConnectTimeout, 90000 with the defaults.
			oWebRequest.Timeout = (int) TimeSpan.FromSeconds(GetWebConnectTimeout()).TotalMilliseconds;
					// needed for timeout in SubmitGetRequestToServer
					// and upload FilePost

            foreach (DictionaryEntry oDictionaryEntry in oHeaders)
			{
				oWebRequest.Headers.Add((string)oDictionaryEntry.Key, (string)oDictionaryEntry.Value);
			}
			return oWebRequest;
		}

		private HttpWebRequest CreateAcisWebRequest(string strWebServerPath, 
			string strMethod)
		{
			return CreateAcisWebRequest(strWebServerPath, strMethod,
				new StringDictionary());
		}

		/// <summary>
		/// Sends a GET to the given handler path and returns the whole response body as text. On a
		/// WebException the HTTP status is recorded and the response closed before rethrowing; the
		/// reader and response are always closed in finally.
		/// </summary>
		private string SubmitGetRequestToServer(string strWebServerPath)
		{
			string reply = "";
			HttpWebResponse oWebResponse = null;
			StreamReader sr = null;

			// Initialize in case we catch an exception before a web connnection is made 
			m_nLastHttpError = (int) HttpStatusCode.OK;

            using (KdbLog log = new KdbLog())
            {
                try
                {
					HttpWebRequest oWebRequest = CreateAcisWebRequest(strWebServerPath, "GET");

					if (m_oX509Certificate2 != null)
                    {
                        oWebRequest.ClientCertificates.Add(m_oX509Certificate2);
                    }

                    log.LogVariable("WebServerURL", oWebRequest.RequestUri.AbsoluteUri);
                    oWebResponse = (HttpWebResponse)oWebRequest.GetResponse();
					
					// From the web response stream, we create a StreamReader to rip it out
					// of the stream
					sr = new StreamReader(oWebResponse.GetResponseStream());
					// The body is read with StreamReader's default encoding detection.
					reply = sr.ReadToEnd();
				}
				catch (WebException e)
				{
					HttpWebResponse httpStatus =  (HttpWebResponse)e.Response;
					if (httpStatus != null)
					{
						HttpStatusCode statusCode = httpStatus.StatusCode;
						m_nLastHttpError = (int) statusCode;
						// Closing frees the connection; the status stays readable for the callers.
						httpStatus.Close();
					}
					log.Log(e);
					throw;
				}
                catch (Exception e)
                {
                    log.Log(e);

                    throw;
                }
                finally
                {
                    if (sr != null)
                        sr.Close();

                    if (oWebResponse != null)
                        oWebResponse.Close();
                }
                return reply;
            }
		}
		#endregion Web Methods

		/// <summary>
		/// Looks up a thumbprint stored as binary in the registry and loads the matching
		/// certificate from the current user's personal store. Example: bytes 1A 2B become "1A-2B"
		/// and then "1A2B". Only valid certificates are searched, and one is kept only when exactly
		/// one matches.
		/// </summary>
		private void IfExistsCacheCertificate()
        {
            object oValue = AscentInfo.GetRegistrySetting("Thumbprint", null, false);
			if (oValue is byte[])
			{
                byte[] bytes = (byte[])oValue;
                string sHex = BitConverter.ToString(bytes);
                string sThumbprint = System.Text.RegularExpressions.Regex.Replace(sHex, "-", "");
                X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
                store.Open(OpenFlags.ReadOnly);
                X509Certificate2Collection certs = store.Certificates.Find(X509FindType.FindByThumbprint, sThumbprint, true);
                if (certs.Count == 1)
                {
                    m_oX509Certificate2 = certs[0];
                }
            }
        }

        /// <summary>
        /// Reads the ConnectSiteTimeout, BatchUploadTimeout and TransferTimeout settings once per
        /// instance. A missing ACIServer element leaves all defaults. Negative values are raised to
        /// 0, and a bad value is logged to the capture log while the previous value is kept.
        /// </summary>
        private void UpdateTimeout()
        {
            if (!m_bTimeoutsUpdated)
            {
                m_bTimeoutsUpdated = true;

                ACConfig acConfig = new ACConfig();
                acConfig.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath);
                DataElement acIClientConfig = new DataElement();
                acIClientConfig.SetXmlString(acConfig.Read());
                DataElement oACIServerConfigElement = acIClientConfig.FindChildElementByName(cm_strAcisElement);
                if (oACIServerConfigElement == null || oACIServerConfigElement.IsNull())
                    return;
				
                DataElement oConnectSiteTimeoutElem = oACIServerConfigElement.FindChildElementByName(cm_strConnectSiteTimeoutElement);
                if (oConnectSiteTimeoutElem != null && !oConnectSiteTimeoutElem.IsNull())
                {
                    try
                    {
                        // Throws DataAccessException or  exception - we catch any exception and do the same as DataAccessException.
                        int nTimeout = oConnectSiteTimeoutElem.GetIntAttribute(cm_strConnectSiteTimeoutAttribute, m_nConnectSiteTimeout);
                        if (nTimeout < 0)
                            nTimeout = 0;
                        m_nConnectSiteTimeout = nTimeout;
                    }
                    catch (Exception e)
                    {
                        Exception ex = new Exception(string.Format("Invalid value in ACConfig: <{0}>{1}</{0}>", cm_strConnectSiteTimeoutElement, oConnectSiteTimeoutElem.ElementText), e);
                        LogExceptionToCaptureLog(ex);
                    }
                }

                DataElement oWebConnectTimeoutElem = oACIServerConfigElement.FindChildElementByName(cm_strWebConnectTimeoutElement);
                if (oWebConnectTimeoutElem != null && !oWebConnectTimeoutElem.IsNull())
                {
                    try
                    {
                        // Throws DataAccessException or  exception - we catch any exception and do the same as DataAccessException.
                        int nTimeout = oWebConnectTimeoutElem.GetIntAttribute(cm_strWebConnectTimeoutAttribute, m_nWebConnectTimeout);
                        if (nTimeout < 0)
                            nTimeout = 0;
                        m_nWebConnectTimeout = nTimeout;
                    }
                    catch (Exception e)
                    {
                        Exception ex = new Exception(string.Format("Invalid value in ACConfig: <{0}>{1}</{0}>", cm_strWebConnectTimeoutElement, oWebConnectTimeoutElem.ElementText), e);
                        LogExceptionToCaptureLog(ex);
                    }
                }

                DataElement oTransferTimeoutElem = oACIServerConfigElement.FindChildElementByName(cm_TransferTimeoutElement);
                if (oTransferTimeoutElem != null && !oTransferTimeoutElem.IsNull())
                {
                    try
                    {
                        // Unlike the other two settings, this one is read from the element text,
                        // not from an attribute.
                        int nTimeout = int.Parse(oTransferTimeoutElem.ElementText);
                        if (nTimeout < 0)
                            nTimeout = 0;
                        m_nTransferTimeout = nTimeout;
                    }
                    catch (Exception e)
                    {
                        Exception ex = new Exception(string.Format("Invalid value in ACConfig: <{0}>{1}</{0}>", cm_TransferTimeoutElement, oTransferTimeoutElem.ElementText), e);
                        LogExceptionToCaptureLog(ex);
                    }
                }
            }
        }

        /// <summary>
        /// Loads the configuration on first use and returns the ping timeout in seconds.
        /// </summary>
        private int GetConnectSiteTimeout()
        {
            UpdateTimeout();
            return m_nConnectSiteTimeout;
        }

        /// <summary>
        /// Example: defaults of 270 and 0 return 270 / 3 = 90 s per attempt; a TransferTimeout of
        /// 300 is larger than 270, so 300 is returned whole.
        /// </summary>
        private int GetWebConnectTimeout()
        {
            UpdateTimeout();
            if (m_nTransferTimeout > m_nWebConnectTimeout)
            {
                return m_nTransferTimeout;
            }

            // Next time it retries connection to the server it will use the same connection
            // object, so set the timeout smaller than the real timeout expect to be used.
            return m_nWebConnectTimeout / cm_nMaxTries;
        }

        /// <summary>
        /// Authentication scheme names under which GetCredentials registers the same credentials.
        /// </summary>
        private static readonly string cm_authMethodNegotiate = "Negotiate";
        private static readonly string cm_authMethodBasic = "Basic";

        /// <summary>
        /// Raised by POSTFilesPut before and after each file; FilesPut subscribes the progress
        /// form's handlers only while a dialog is shown.
        /// </summary>
        private event ACISfrmFileCopy.UpdateProgessEventHandler UpdateProgressEvent;
        private event ACISfrmFileCopy.UpdateFileUploadHandler UpdateFileEvent;

        /// <summary>
        /// Lowest server major version that CheckVersionCompatibilityError accepts before reporting
        /// the server as incompatible.
        /// </summary>
        private static readonly int cm_nMinCompatibleACISVersion = 8;
	}	
}
