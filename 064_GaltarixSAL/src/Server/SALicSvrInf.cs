/*
 * Hosts the license server as one shared object reachable through WCF and .NET remoting, handing
 * out per-client keys and routing operations to an implementation object. GetLicSrvKey registers a
 * client connection in m_Sessions under a rising key and links it to a per-session SessionLicense
 * in m_Connections. Shared connections are reused where application sharing allows, and edition
 * licenses are checked when a new one would pass the non-enterprise cap. Execute validates the
 * boot Guid and key before dispatching, and reports failures as SOAP-serialized exceptions that
 * the WithException and GetLicenseInfo wrappers turn into WCF error objects. Init starts a flush
 * worker and a ConnectionReaper, and CleanupConnections drops disposed or idle clients;
 * m_Sessions.SyncRoot is the one lock for both tables.
 */
using System;

using Galtarix.SAL;
using Galtarix.SAL.Client;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;

using Galtarix.SAL.Common;
using Galtarix.SAL.Server.Constants;


using System.Runtime.Remoting;

using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;

using System.Diagnostics;

using System.IO;

using System.Net;
using System.ServiceModel;

using ACLicInf;

using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Soap;

namespace Galtarix.SAL.Server
{
    #region SA license server

    /// <summary>
    /// InstanceContextMode.Single makes WCF route every call to this one object, so all fields are
    /// shared across concurrent requests; that is why m_Connections is touched only while
    /// m_Sessions.SyncRoot is held.
    /// </summary>
    [ServiceBehavior(Namespace = "sal.galtarix.com", InstanceContextMode = InstanceContextMode.Single)]
    public class SALicInterface : MarshalByRefObject, ISALicInterface, ILicInterface
    {
        #region private : fields

        private CLicInterfaceImpClass m_Imp;
        private LicFlushWorker m_Worker;

        /// <summary>
        /// Maps a session key string to its SessionLicense: either SALicSession.ToString() or a
        /// Host+ConfigurationId alias added in CreateConnection. This Hashtable is not
        /// synchronized, so every caller holds m_Sessions.SyncRoot.
        /// </summary>
        private Hashtable m_Connections = new Hashtable(101);
        /// <summary>
        /// Client connections keyed by the boxed Int64 issued in GetLicSrvKey; lookups must use a
        /// long, since a boxed int of the same value does not match the key.
        /// </summary>
        private Hashtable m_Sessions = Hashtable.Synchronized(new System.Collections.Hashtable(89));

        /// <summary>
        /// Regenerated on each Init; Execute refuses calls carrying any other Guid, so keys issued
        /// before a restart get the retry reply.
        /// </summary>
        private Guid m_BootId;
        /// <summary>
        /// Next key to issue; reset to zero in Init and advanced only under m_Sessions.SyncRoot.
        /// </summary>
        private long m_KeyCount;

        private ConnectionReaper m_HouseKeeper;
        /// <summary>
        /// Number of connections per host allowed before an Enterprise or StandardEditionUpgrade
        /// license is demanded; see IsRechHitSessionLimit.
        /// </summary>
        private int m_NonEnterpriseMaxSession;
        /// <summary>
        /// When set, GetLicSrvKey accepts only clients whose host equals the local DNS host name,
        /// ignoring case.
        /// </summary>
        private bool m_StandaloneServerFlag;

        #endregion

        #region private : constructors

        /// <summary>
        /// If creating the implementation fails, the error is rethrown with code 9002 and no server
        /// object is produced; Init must still run before clients call in.
        /// </summary>
        internal SALicInterface()
        {
            try
            {
                m_Imp = new CLicInterfaceImpClass();
            }
            catch (Exception ex)
            {
                ThrowLicSrvExceptionWithCode(this, ex, m_Imp, 9002);
            }
        }

        #endregion

        #region public server operations

        /// <summary>
        /// Must run before any client call: it issues a fresh boot Guid, restarts key numbering at
        /// zero and records the options. The finally block starts the flush worker (five-minute
        /// delay) and the reaper (two minutes) even when m_Imp.Init fails; the mapped exception
        /// still propagates afterwards.
        /// </summary>
        public void Init(bool bIsStandaloneServer, int nMaxSessionNonEnterprise)
        {
            m_KeyCount = 0;
            m_BootId = Guid.NewGuid();
            m_StandaloneServerFlag = bIsStandaloneServer;
            m_NonEnterpriseMaxSession = nMaxSessionNonEnterprise;

            try
            {
                m_Imp.Init();
            }
            catch (Exception ex)
            {
                ThrowLicSrvException(this, ex, m_Imp);
            }
            finally
            {
                m_Worker = new LicFlushWorker(m_Imp, TimeSpan.FromMinutes(5));
                m_HouseKeeper = new ConnectionReaper(this, TimeSpan.FromMinutes(2));
            }
        }

        //should be called when the server is about to be shutdown
        internal void Shutdown()
        {
            //stop worker
            if (null != m_Worker)
            {
                // Both background workers are stopped before m_Imp is disposed, so no flush or
                // reaping runs against a released implementation.
                m_Worker.OnStop();
                m_Worker = null;
            }

            //stop house keeper
            if (null != m_HouseKeeper)
            {
                m_HouseKeeper.OnStop();
                m_HouseKeeper = null;
            }

            CleanupSessionPool();

            // cleanup the backgournd worker of CoreSvr
            if (null != m_Imp)
            {
                m_Imp.Dispose();
                // When m_Imp is a COM runtime callable wrapper, its reference is released right
                // away instead of waiting for finalization.
                if (Marshal.IsComObject(m_Imp)) Marshal.ReleaseComObject(m_Imp);
                m_Imp = null;
            }
        }

        /// <summary>
        /// Returning null gives this remoting object an unlimited lease, so it is not disconnected
        /// while idle.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        #endregion

        #region private connection management

        /// <summary>
        /// Returns the SessionLicense shared by all clients with the same session string, creating
        /// it on first use. The lock spans lookup, creation and insertion, so two clients of one
        /// session cannot both create one; a throw from the license check leaves the table
        /// unchanged.
        /// </summary>
        internal SessionLicense GetOrCreateSession(SALicSession oSession)
        {
            SessionLicense oConnection = null;
            lock (m_Sessions.SyncRoot)
            {
                if (!m_Connections.Contains(oSession.ToString()))
                {
                    oConnection = CreateConnection(oSession);
                    m_Connections.Add(oSession.ToString(), oConnection);
                }
                else
                {
                    oConnection = (SessionLicense)m_Connections[oSession.ToString()];
                }
            }
            return oConnection;
        }

        // The code logic flow for SessionSharing: (The connection is host+user name)
        // if this is Session0, then go to normal logic
        // if this is non-Session0 Connection 
        //    1) go to look for existing any Session0 active connection is available
        //	     - If there is Session0 Active and Non-Session-0 Active, reuse Non-Session-0 active
        //	        - else if there is only Session0 active reuse that Session0 Active
        //    2) IF there is no Active Session0, the go to search if there is non-Session0 active connection is available
        //	     - If there is a Non-Session0 active connection, reuse that non-Session0 configuration. (for example Session0 is timed out)
        //	3) If there is no Session0 and non-Session0 active available,
        //	   go to normal logic, because a new connection will be created
        //NOTE, this function should be called wth m_Sessions.SyncRoot locked
        private SessionLicense CreateConnection(SALicSession oSession)
        {
            SessionLicense oConnection = null;

            String strSession0 = "";
            String strSession1 = "";
            Boolean fFindSession0 = false;
            Boolean fFindSession1 = false;
            Int32 nCurrConnectionCnt = 0;

            // The host scan runs only for ConfigurationId 0. It counts every stored key on the
            // same host, ignoring case. When sharing is on, it also remembers the first key with
            // Instance 0 and the first with any other Instance, each key parsed back through
            // SALicSession(string).
            if (oSession.ConfigurationId == 0)
            {
                foreach (String key in m_Connections.Keys)
                {
                    SALicSession keyid = new SALicSession(key);

                    if (String.Compare(oSession.Host, keyid.Host, StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        nCurrConnectionCnt += 1;

                        if (oSession.ApplicationSharing)
                        {
                            if (keyid.Instance == 0 && !fFindSession0)
                            {
                                fFindSession0 = true;
                                strSession0 = key;
                            }
                            else if (keyid.Instance != 0 && !fFindSession1)
                            {
                                strSession1 = key;
                                fFindSession1 = true;
                            }
                        }
                    }
                }
            }

            if (oSession.ApplicationSharing)
            {
                // When both kinds were found, one is taken off the count, so a Session0 key and a
                // non-Session0 key on the same host count as one connection toward the cap.
                if ((fFindSession0 == true))
                {
                    if (fFindSession1 == true)
                    {
                        nCurrConnectionCnt = nCurrConnectionCnt - 1; // connection cnt should count how many connection is already there
                    }


                    // Example: sharing on, host A holds one Instance 0 key and no other. A new
                    // Instance 2 session sees fFindSession0 true and fFindSession1 false, so it
                    // reuses that Session0 connection and no license check is made.
                    if ((oSession.Instance != 0 && fFindSession1 == false))
                    {
                        oConnection = (SessionLicense)m_Connections[strSession0];
                    }
                }
            }

            if (oSession.ApplicationSharing)
            {
                // A Session0 request on a host that already has a non-Session0 key reuses that
                // connection instead, again skipping the license check.
                if ((oSession.Instance == 0))
                {
                    if ((fFindSession1 == true))
                    {
                        oConnection = (SessionLicense)m_Connections[strSession1];
                    }
                }

            }

            // The session cap is checked only when nothing was reused, using the host count
            // gathered above; a SALicSrvException from the check propagates and nothing is stored.
            if ((null == oConnection))
            {
                CheckLicenseWhenFirstConnection(nCurrConnectionCnt);
                oConnection = new SessionLicense(m_Imp, oSession.ToString());
                /*only add new connection object to hash table under following conditions:
                 * 1) Session Sharing Enabled
                 * 2) not Session0
                 * 3) alwo got configuration is available
                 * 4) overall Session0 is not available
                 */
                if (oSession.ApplicationSharing && oSession.Instance != 0 && oSession.ConfigurationId == 0 && !fFindSession0 && !fFindSession1)
                {
                    // ConfigurationId is 0 here, so the alias looks like "hostA+0". It points to
                    // the same object that GetOrCreateSession also stores under
                    // oSession.ToString(), which keeps it present for later scans of this host.
                    String key = String.Format("{0}+{1}", oSession.Host, oSession.ConfigurationId);
                    m_Connections.Add(key, oConnection);
                }
            }
            return oConnection;
        }

        private void CheckLicenseWhenFirstConnection(int currConnectionCnt)
        {
            // Throws only when adding one more connection passes the non-enterprise cap; otherwise
            // returns without checking any license.
            if (IsRechHitSessionLimit(currConnectionCnt))
            {
                CheckEnterpriseOrStandardUpgradeLicense();
            }
        }

        /// <summary>
        /// Virtual, so a derived server can replace the edition check. Throws 9006 with LetThrow
        /// when neither Enterprise nor StandardEditionUpgrade is licensed; hasLicense errors other
        /// than its two absence codes propagate as they are.
        /// </summary>
        protected virtual void CheckEnterpriseOrStandardUpgradeLicense()
        {
            if (!hasLicense(SALicenseIds.Enterprise) && !hasLicense(SALicenseIds.StandardEditionUpgrade))
            {
                throw new SALicSrvException(this, 9006, SALicClientErrResponseEnum.LetThrow);
            }
        }

        private bool IsRechHitSessionLimit(int currConnectionCnt)
        {
            // Counts the connection about to be made. With a cap of 2, an existing count of 1
            // gives 2 > 2, false; a count of 2 gives 3 > 2, true.
            bool fReachHistLimit = (currConnectionCnt + 1) > this.m_NonEnterpriseMaxSession;
            return fReachHistLimit;
        }

        private bool hasLicense(SALicenseIds nLicenseId)
        {
            int pLicenseVal = 0;
            try
            {
                pLicenseVal = 0;
                // A normal return from CheckFeatureLicense means the feature is licensed; the
                // value it writes back is not used.
                m_Imp.CheckFeatureLicense((int)nLicenseId, ref pLicenseVal);
                return true;
            }
            catch (Exception ex)
            {
                // The failure is mapped only to read its code. 8010 and 8034 mean the license is
                // absent; any other code rethrows the original exception, not the mapped one.
                // Example: a COMException with HRESULT 0x80041F4A keeps low bits 0x1F4A = 8010 and
                // yields false.
                SALicSrvException srvException = HandleException(this, ex, m_Imp);

                int nError = srvException.Error; 
                if (nError == 8010 ||
                    nError == 8034)
                {
                    return false;
                }

                throw;
            }
        }

        internal void CleanupConnections()
        {
            // Entry point for periodic cleanup; takes the lock that FlushUnsafe and
            // CleanupSessionPool expect their caller to hold.
            lock (m_Sessions.SyncRoot)
            {
                FlushUnsafe();
            }
        }

        // should be called with m_Sessions.SyncRoot locked
        private void FlushUnsafe()
        {
            // Keys are collected and removed after the loop because changing a Hashtable while
            // enumerating it invalidates the enumerator.
            ArrayList oFlush = new ArrayList();
            string strSessionsRemoved = string.Empty;
            
            foreach (DictionaryEntry oEntry in m_Sessions)
            {
                SALicConnection oConnection = (SALicConnection)oEntry.Value;

                // Disposed connections are dropped silently; live ones unused for more than 20
                // minutes since GetLastUsage are disposed, logged and reported closed.
                if (oConnection.Disposed)
                {
                    oFlush.Add(oEntry.Key);
                }
                else if ((DateTime.Now - oConnection.GetLastUsage()).TotalMinutes > 20)
                {
                    strSessionsRemoved += (oConnection.ToString() + Environment.NewLine);

                    // Server-side cleanup does NOT cause the count to decrement when the session user quits. If the session user quits
                    // then we will get a zombie so we need to remove the zombies from the server-side.
                    oFlush.Add(oEntry.Key);
                    SALicSession oSession = oConnection.GetSession();
                    oConnection.Dispose();
                    // Called with the lock already held, which Monitor allows because it is
                    // reentrant on the same thread. It can drop the session's SessionLicense once
                    // no live client of that session remains.
                    ReportLicSessionClose(oSession);
                }
            }

            // One event log error lists every connection timed out in this pass, one per line.
            if (strSessionsRemoved.Length > 0)
            {
                String strDebugMsg = SAMessageTable.PerfIssue_Code4294 + Environment.NewLine + strSessionsRemoved;
                SAEventLogger.WriteErrorToEventLog(SAMessageTable.SessionTimeoutOccurred + strDebugMsg);
            }

            //remove license objects from hash table
            foreach (object oKey in oFlush)
            {
                m_Sessions.Remove(oKey);
            }

            CleanupSessionPool();
        }

        //should be called with m_Sessions.SyncRoot locked
        private void CleanupSessionPool()
        {
        }

        #endregion

        #region ILicInterface Members
		
        /// <summary>
        /// Registers a client and returns its key through lLicServerKey and the boot Guid through
        /// oBootGuid. Returns null on success; any failure, including the standalone host check
        /// (9003) or the session cap, comes back as SOAP bytes of an SALicSrvException rather than
        /// being thrown.
        /// </summary>
        public byte[] GetLicSrvKey(String strHost, 
								   String strName,
								   ref Int64 lLicServerKey,
								   ref Guid oBootGuid)
        {
            try
            {
                // Set before anything can fail, so the caller receives the current boot Guid even
                // on an error.
                oBootGuid = m_BootId;
                var session = new SALicSession(strHost);
                if ((m_StandaloneServerFlag) &&
					(!session.Host.Equals(System.Net.Dns.GetHostName(), StringComparison.OrdinalIgnoreCase)))
                {
                    throw new SALicSrvException(this, 9003, SALicClientErrResponseEnum.LetThrow);
                }
                var oConnection = GetOrCreateSession(session);
                var oLicSession = new SALicConnection(m_Imp, oConnection, session, strName);

                lock (m_Sessions.SyncRoot)
                {
                    // Key 0 means this is the first client since Init, so a 9005 message is
                    // written to the event log as an informational entry.
                    if (0 == m_KeyCount)
                    {
                        SALicSrvException oServerUp =
							new SALicSrvException(this, 9005, SALicClientErrResponseEnum.Success);
                        SAEventLogger.WriteToEventLog(oServerUp.Message, EventLogEntryType.Information);
                    }
                    // Keys count up from 0 per boot: the first client gets 0, the second 1. The
                    // lock keeps insertion and numbering atomic against concurrent callers.
                    m_Sessions.Add(m_KeyCount, oLicSession);
                    m_KeyCount += 1;
                    lLicServerKey = m_KeyCount - 1;
                }

                return null;
            }
            catch (Exception exception)
            {
                return SALicConnection.SerializeException(HandleException(this, exception, m_Imp));
            }
        }

        /// <summary>
        /// Runs one operation for a client key and returns null on success, otherwise SOAP bytes of
        /// the exception. A boot Guid that differs from the current one, or an unknown key, yields
        /// 9004 with RetryRequired.
        /// </summary>
        public byte[] Execute(Int64 lLicServerKey,
                              Guid oBootGuid,
                              LicOperationEnum eOperation,
                              object[] oArgArray,
                              ref object oReturn,
                              ref object[] oRefArgArray)
        {
        	// Ensure bootID hasn't changed - restarted LiCSvr
            if (oBootGuid.CompareTo(m_BootId) == 0)
            {
                // GetActiveSession needs no client key, so it is answered for any caller holding
                // the current boot Guid.
                if ((int)LicOperationEnum.SA_LIC_GetActiveSession == (int)eOperation)
                {
                    try
                    {
                        oReturn = GetActiveSessionLocal();
                        return null;
                    }
                    catch (Exception exception)
                    {
                        return SALicConnection.SerializeException(exception);
                    }
                }

                // The synchronized Hashtable returns null for a missing key, which falls through
                // to the 9004 reply.
                SALicConnection connection = ((SALicConnection)m_Sessions[lLicServerKey]);
                if (connection != null)
                {
                    byte[] exceptionBytes = connection.Execute(eOperation, oArgArray, ref oReturn, ref oRefArgArray);

                    // Runs after connection.Execute, so the connection has handled the close
                    // before ReportLicSessionClose looks for remaining live clients of the same
                    // session.
                    if ((int)LicOperationEnum.SA_LIC_ReportLicSessionClose == (int)eOperation)
                    {
                        this.ReportLicSessionClose(connection.GetSession());
                        CleanupSessionPool(); // AfterReportLicSessionClose
                    }

                    return exceptionBytes;
                }
            }

            return SALicConnection.SerializeException(new SALicSrvException(this,
                9004,
                SALicClientErrResponseEnum.RetryRequired));
        }

        private void ReportLicSessionClose(SALicSession session)
        {
            // Removes the session's SessionLicense from m_Connections only when no non-disposed
            // client in m_Sessions has the same session string, ignoring case; otherwise the
            // shared connection stays for the remaining clients.
            bool fAnyRemoteConnOfThisSession = false;

            lock (m_Sessions.SyncRoot)
            {
                foreach (DictionaryEntry sessionEntry in m_Sessions)
                {
                    SALicConnection con = (SALicConnection)sessionEntry.Value;
                    if (!con.Disposed && con.GetSession().ToString().Equals(session.ToString(), StringComparison.OrdinalIgnoreCase))
                    {
                        fAnyRemoteConnOfThisSession = true;
                        break;
                    }
                }

                if (!fAnyRemoteConnOfThisSession && m_Connections.ContainsKey(session.ToString()))
                {
                    // If no more Remote client conn in m_Sessions with session.key, remove the configuration
                    m_Connections.Remove(session.ToString());
                    CleanupSessionPool();
                }
            }
        }

        public Guid Ping()
        {
            // Returns the Guid that Execute compares against, so a client can tell whether the
            // server has restarted since it got its key.
            return m_BootId;
        }

        #endregion

        #region local methods

        private String[] GetActiveSessionLocal()
        {
            // Builds the list returned for GetActiveSession. It first adds each distinct URL of a
            // live local connection with at least one active seat. Then, for every remote client
            // reported by m_Imp, it adds the client's info string once per unit of use of each
            // feature, so duplicates occur there.
            try
            {
                //get session from license server
                StringCollection oStrings = new System.Collections.Specialized.StringCollection();

                // Only the local connection scan runs under the lock; the remote client queries go
                // to m_Imp afterwards.
                lock (m_Sessions.SyncRoot)
                {
                    foreach (DictionaryEntry oEntry in m_Sessions)
                    {
                        SALicConnection oConnection = ((SALicConnection)oEntry.Value);
                        if (!oConnection.Disposed && (oConnection.GetActiveSeats() > 0))
                        {
                            String strUrl = oConnection.GetUrl();
                            if (!oStrings.Contains(strUrl))
                            {
                                oStrings.Add(strUrl);
                            }
                        }
                    }
                }

                int nClientCount = m_Imp.GetRemoteClientCount();

                for (int m = 0; m < nClientCount; m++)
                {
                    String strAddr = string.Empty;
                    String strClientInfo = string.Empty;
                    String strClientVersion = string.Empty;
                    Int32 nFeature = 0;
                    Int32 nUse = 0;

                    //get remote client info
                    m_Imp.GetRemoteClientInfo(m, ref strAddr, ref strClientInfo, ref strClientVersion);
                    int nFeatureCount = m_Imp.GetRemoteClientFeatureCount(strAddr, strClientVersion);

                    for (int n = 0; n < nFeatureCount; n++)
                    {
                        m_Imp.GetRemoteClientFeature(strAddr, strClientVersion, n, ref nFeature, ref nUse);

                        // Example: a remote client with two features used 2 and 1 times adds its
                        // info string three times; a use of 0 adds nothing.
                        while (nUse-- > 0)
                        {
                            oStrings.Add(strClientInfo);
                        }
                    }
                }

                String[] oArray = new String[oStrings.Count];
                oStrings.CopyTo(oArray, 0);
                return oArray;
            }
            catch (Exception exception)
            {
                // Any failure, local or from m_Imp, is rethrown as an SALicSrvException, which
                // Execute then serializes.
                ThrowLicSrvException(this, exception, m_Imp);
                return null;
            }
        }

        #endregion

        #region static methods

        //may throw LicSrvException
        public void GetLicSrvKeyWithException(String strHost, 
																							String strName,
																						  ref Int64 lLicServerKey,
																						  ref Guid oBootGuid,
				                                      ref SALicSrvExceptionWcf retEx)
        {
            // WCF-facing wrapper: retEx stays null on success; on failure the bytes are read back
            // and wrapped in an SALicSrvExceptionWcf instead of thrown. GetLicSrvKey only ever
            // serializes an SALicSrvException, so the cast holds.
            retEx = null;
            byte[] exceptionBytes = GetLicSrvKey(strHost, strName, ref lLicServerKey, ref oBootGuid);

            if (exceptionBytes != null)
            {
                SALicSrvException serviceException = (SALicSrvException)DeserializeSoap(exceptionBytes);
                retEx = new SALicSrvExceptionWcf(serviceException);
            }
        }

        //may throw LicSrvException
        public void ExecuteWithException(Int64 lLicServerKey,
                                   Guid oBootGuid,
                                   Int32 eOperation,
                                   object[] oArgArray,
                                   ref object oReturn,
                                   ref object[] oRefArgArray,
                                   ref SALicSrvExceptionWcf retEx)
        {
            // Same wrapping for Execute, with eOperation taken as a plain Int32 and cast to
            // LicOperationEnum.
            retEx = null;
            byte[] exceptionBytes = Execute(lLicServerKey, oBootGuid, (LicOperationEnum)eOperation, oArgArray, ref oReturn, ref oRefArgArray);

            // For these two string-list operations, the string[] result moves into oRefArgArray
            // (array covariance lets string[] stand as object[]) and oReturn is cleared. This
            // happens before the error check, so it runs on failure too.
            if (eOperation == (int)LicOperationEnum.SA_LIC_GetSessionConfiguration || eOperation == (Int32)LicOperationEnum.SA_LIC_GetActiveSession)
            {
                oRefArgArray = (string[])oReturn;
                oReturn = null;
            }

            if (exceptionBytes != null)
            {
                Exception generalException = (Exception)DeserializeSoap(exceptionBytes);

                SALicSrvException serviceException = null;
                // Any deserialized exception that is not an SALicSrvException is wrapped as 7002
                // with the Unknown response, keeping only its message.
                if (!(generalException is SALicSrvException))
                {
                    serviceException = new SALicSrvException(this,
                        7002,
                        SALicClientErrResponseEnum.Unknown,
                        generalException.Message);
                }
                else
                {
                    serviceException = (SALicSrvException)generalException;
                }

                retEx = new SALicSrvExceptionWcf(serviceException);
            }
        }

        public void GetLicenseInfo(Int64 lLicServerKey,
                                   Guid oBootGuid,
                                   Int32 eOperation,
                                   object[] oArgArray,
                                   ref object oReturn,
                                   ref object[] oRefArgArray,
                                   ref SALicenseInfo licInfo,
                                   ref SALicSrvExceptionWcf retEx)
        {
            // Expects a successful operation to leave SOAP bytes of an SALicenseInfo in oReturn.
            // On each normal return, exactly one of licInfo and retEx is non-null.
            byte[] exceptionBytes = Execute(lLicServerKey, oBootGuid, (LicOperationEnum)eOperation, oArgArray, ref oReturn, ref oRefArgArray);

            if (exceptionBytes == null) // no error on server side
            {
                object retSerializedLicInfo = DeserializeSoap(oReturn as byte[]);

                if (retSerializedLicInfo is SALicenseInfo)
                {
                    licInfo = (SALicenseInfo)retSerializedLicInfo;
                    retEx = null;
                }
                else
                {
                    retEx = new SALicSrvExceptionWcf();
                    retEx.Message = SAMessageTable.InvalidServerBufrMessageContent;
                    licInfo = null;
                }

                return;
            }

            // error occured on server side
            object error = DeserializeSoap(exceptionBytes);

            // An error payload that does not deserialize to an SALicSrvException gets a generic
            // message built from two message-table strings.
            if (error is SALicSrvException)
            {
                retEx = new SALicSrvExceptionWcf(error as SALicSrvException);
                licInfo = null;
            }
            else
            {
                retEx = new SALicSrvExceptionWcf();
                retEx.Message = SAMessageTable.DeserializeSrvExceptionFailure + SAMessageTable.InvalidServerBufrMessageContent;
                licInfo = null;
            }        
        }

        internal static object DeserializeSoap(byte[] objBytes)
        {
            // Reads one SOAP-serialized object, resolving its types through LicenseTypeBinder.
            // Failures are written to the event log and rethrown, and the stream is closed either
            // way.
            object obj = null;
            IFormatter deserializer = new SoapFormatter();
            deserializer.Binder = new LicenseTypeBinder();
            MemoryStream oMemStream = new MemoryStream(objBytes);
            try
            {
                obj = deserializer.Deserialize(oMemStream);
            }
            catch (Exception e)
            {
                SAEventLogger.WriteErrorToEventLog(e.Message + SAMessageTable.MultiLineSeparator + e.StackTrace);
                throw;
            }
            finally
            {
                oMemStream.Close();
            }
            return obj;
        }

        private static SALicClientErrResponseEnum GetClientResCode(CLicInterfaceImpClass oImp, int nLicSvrError)
        {
            // The response becomes LetThrow if m_Imp reports a pending background exception by
            // throwing from CheckForBackgroundException; otherwise it stays Unknown.
            SALicClientErrResponseEnum eClientResCode = SALicClientErrResponseEnum.Unknown;

            if (eClientResCode == SALicClientErrResponseEnum.Unknown)
            {
                try
                {
                    oImp.CheckForBackgroundException();
                }
                catch
                {
                    eClientResCode = SALicClientErrResponseEnum.LetThrow;
                }
            }
            return eClientResCode;
        }

        private static int ValidSALicError(int nError)
        {
            // Keeps the low 16 bits of the code and accepts them only in 8000..9999; 0 means out
            // of range. Example: 0x80041F4A keeps 0x1F4A = 8010 and returns it, while 0x80004005
            // keeps 0x4005 = 16389 and returns 0.
            int nErrorBak = nError & 0x0000FFFF;
            if (nErrorBak >= 8000 && nErrorBak <= 9999)
            {
                return nErrorBak;
            }
            return 0;
        }

        /// <summary>Convert a system exception to be SAException or its derivative
        /// object</summary>
        private static SALicSrvException HandleException(Object oSource,
            Exception oException,
            CLicInterfaceImpClass oImp)
        {
            //default error handling routine
            if (oException is SALicSrvException)
            {
                return (SALicSrvException)oException;
            }
            // COM codes whose low bits fall in 8000..9999 keep that code, with a response from
            // GetClientResCode. Other COM codes become 9000 with the raw code and message as text,
            // and non-COM exceptions become 9001, both with LetThrow.
            if (oException is COMException)
            {
                COMException ce = (COMException)oException;

                //handle COM exception
                //convert system error to be application error. 
                //application error less than 8000 is reserved internally by LicSvr
                //
                int nErrorBak = ValidSALicError(ce.ErrorCode);
                if (nErrorBak != 0)
                {
                    SALicClientErrResponseEnum eClientResCode = GetClientResCode(oImp, nErrorBak);
                    return new SALicSrvException(oSource, nErrorBak, eClientResCode, ce.Message, SAMessageTable.Emptypstr);
                }
                return new SALicSrvException(oSource,
                    9000,
                    SALicClientErrResponseEnum.LetThrow,
                    ce.ErrorCode.ToString() + SAMessageTable.MultiLineSeparator + ce.Message);
            }
            return new SALicSrvException(oSource,
                9001,
                SALicClientErrResponseEnum.LetThrow, oException.Message);
        }

        /// <summary>
        /// Handle outgoing COM Exceptions
        /// 
        /// Here we explicitly convert a system exception to be a LicSrvException.
        /// Since remote exception has a problem, it will convert to SystemException if error info is not remoted properly        
        /// </summary>
        /// <param name="oSource"></param>
        /// <param name="oException"></param>
        public static void ThrowLicSrvException(Object oSource,
            Exception oException,
            CLicInterfaceImpClass oImp)
        {
            // Always throws the mapped exception; it never returns normally.
            throw HandleException(oSource, oException, oImp);
        }

        internal static void ThrowLicSrvExceptionWithCode(Object oSource, 
            Exception oException, 
            CLicInterfaceImpClass oImp, 
            int nDefaultErrId)
        {
            string strError;
            // Unlike ThrowLicSrvException, the thrown code is always nDefaultErrId, with the
            // original code, source and message kept only in the text. The response is copied from
            // an SALicSrvException, computed by GetClientResCode for COM codes in 8000..9999, and
            // LetThrow otherwise.
            SALicClientErrResponseEnum eClientResCode = SALicClientErrResponseEnum.LetThrow;

            if (oException is SALicSrvException)
            {
                SALicSrvException oBackup = (SALicSrvException)oException;
                strError = oBackup.Error + SAMessageTable.MultiLineSeparator +
                       oBackup.Source + SAMessageTable.MultiLineSeparator +
                       oBackup.Message;

                eClientResCode = oBackup.ClientResponse;
            }
            else if (oException is COMException)
            {
                COMException oBackup = (COMException)oException;
                strError = oBackup.ErrorCode + SAMessageTable.MultiLineSeparator +
                       oBackup.Source + SAMessageTable.MultiLineSeparator +
                       oBackup.Message;

                int nErrorBak = ValidSALicError(oBackup.ErrorCode);
                if (nErrorBak != 0)
                {
                    eClientResCode = GetClientResCode(oImp, nErrorBak);
                }
            }
            else
            {
                strError = oException.Source + SAMessageTable.MultiLineSeparator + oException.Message;
            }
            throw new SALicSrvException(oSource, nDefaultErrId, eClientResCode, strError);
        }

        #endregion
    }

    #endregion
}

namespace Galtarix.SAL
{
    internal sealed class LicenseTypeBinder : SerializationBinder
    {
        /// <summary>
        /// During SOAP deserialization, the SALicenseInfo and SAException names from the two listed
        /// Galtarix.SAL.Inf assembly names map to the local types. Every other name is resolved
        /// through Type.GetType, using a name built from a message-table format.
        /// </summary>
        public override Type BindToType(string assemblyName, string typeName)
        {
            if ((assemblyName == "Galtarix.SAL.Inf, Version=4.1.1.0, Culture=neutral, PublicKeyToken=e72157b9f532d032") ||
                (assemblyName == "Galtarix.SAL.Inf, Version=4.1.2.0, Culture=neutral, PublicKeyToken=e72157b9f532d032"))
            {
                if (typeName == "Galtarix.SAL.Inf.SALicenseInfo")
                {
                    return typeof(SALicenseInfo);
                }
                else if ((typeName == "Galtarix.SAL.Inf.SAException") ||
                         (typeName == "Galtarix.SAL.Inf.SAException"))
                {
                    return typeof(SAException);
                }
                else if (typeName == "Galtarix.SAL.Inf.SAException")
                {
                    return typeof(SALicSrvException);
                }
            }

            return Type.GetType(String.Format(SAMessageTable.RemoteExecutionServerInfo, typeName, assemblyName));
        }
    }
}
