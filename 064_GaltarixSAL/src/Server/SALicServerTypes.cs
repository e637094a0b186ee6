/*
 * Support types of the licence server: message texts and licence IDs, an event-log writer under
 * the SALicSrv source, the server type, and three internal helpers. SessionLicense counts how many
 * holders each licence ID has within one session, so the engine's CheckFeatureLicense runs only on
 * the first request. ConnectionReaper calls SALicInterface.CleanupConnections once per delay
 * interval. LicenseInfoWrapper releases a COM licence info object when it is disposed.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Threading;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;

namespace Galtarix.SAL.Server.Constants
{
    public static class SAMessageTable
    {
        public const string DeserializeSrvExceptionFailure = "The server's error could not be read. ";
        public const string Emptypstr = "";
        public const string InvalidServerBufrMessageContent = "The server's answer holds no licence information.";
        public static readonly string MultiLineSeparator = Environment.NewLine;
        public const string PerfIssue_Code4294 = "(4294) Sessions idle for more than 20 minutes were closed:";
        public const string RemoteExecutionServerInfo = "{0}, {1}";
        public const string SessionTimeoutOccurred = "Licence sessions timed out. ";
    }

    public enum SALicenseIds
    {
        Enterprise = 15, // the feature that the parts check as the Enterprise licence (050, 053, 068)
        StandardEditionUpgrade
    }
}

namespace Galtarix.SAL.Common
{
    /// <summary>The licence server's background threads: the framework's worker.</summary>
    public abstract class SABackgroundWorker : Galtarix.RENLETEC.Threading.BackgroundWorker
    {
        protected SABackgroundWorker(TimeSpan oDelayTime, ThreadPriority ePriority) : base(oDelayTime, ePriority) { }
    }

    public static class SAEventLogger
    {
        private const string cm_strSource = "SALicSrv";

        public static void WriteErrorToEventLog(string strMessage)
        {
            WriteToEventLog(strMessage, EventLogEntryType.Error);
        }

        public static void WriteToEventLog(string strMessage, EventLogEntryType eType)
        {
            // If SALicSrv is not yet a registered event source, WriteEntry tries to create it, and
            // that needs administrative rights.
            EventLog.WriteEntry(cm_strSource, strMessage, eType);
        }
    }
}

namespace Galtarix.SAL.Server
{
    public enum eSALicSvrType
    {
        Standalone, // clients of this host only
        Network
    }

    public enum eSALLicSvrWcfType
    {
        None
    }

    /// <summary>
    /// The licences of one client session, shared by its connections: the engine is asked once for
    /// an ID however many of them hold it.
    /// </summary>
    internal class SessionLicense
    {
        private readonly CLicInterfaceImpClass m_Imp;
        private readonly string m_strSession;
        /// <summary>
        /// Maps a licence ID to the number of its outstanding requests in this session. Any ID
        /// present has a count of at least 1.
        /// </summary>
        private readonly Dictionary<int, int> m_Held = new Dictionary<int, int>();

        internal SessionLicense(CLicInterfaceImpClass oImp, string strSession)
        {
            m_Imp = oImp;
            m_strSession = strSession;
        }

        internal void RequestLicense(int nLicenseID, ref int nChallenge)
        {
            // The lock stops two connections of one session that request at the same moment from
            // both finding the ID absent and checking it twice.
            lock (m_Held)
            {
                int nCount;
                if (!m_Held.TryGetValue(nLicenseID, out nCount))
                {
                    // Only the first request for an ID reaches the engine, and on later requests
                    // nChallenge comes back unchanged. If the check throws, no count is recorded
                    // and the next request asks again. For example, two requests for ID 15 make
                    // one check and leave a count of 2.
                    m_Imp.CheckFeatureLicense(nLicenseID, ref nChallenge);
                }
                m_Held[nLicenseID] = nCount + 1;
            }
        }

        internal void ReleaseLicense(int nLicenseID)
        {
            lock (m_Held)
            {
                int nCount;
                // A release of an ID that is not held does nothing. A count of 2 drops to 1, and
                // at 1 the entry is removed, so the next request checks with the engine again.
                if (m_Held.TryGetValue(nLicenseID, out nCount))
                {
                    if (nCount > 1) m_Held[nLicenseID] = nCount - 1;
                    else m_Held.Remove(nLicenseID);
                }
            }
        }

        internal void RequestClusteredLicenses(int nLicenseID, int nCount, ref int nChallenge)
        {
            // Goes to the engine on every call. It is not counted in m_Held, so ReleaseLicense
            // does not affect it.
            m_Imp.CheckFeatureLicense(nLicenseID, ref nChallenge);
        }

        // Equivalent licences are the engine's (GetLicenseEquivalencyID); a session keeps nothing for them.
        internal void RegisterEquivalency() { }
        internal void UnRegisterEquivalency() { }

        /// <summary>The client's host, as the list of active sessions shows it.</summary>
        public override string ToString()
        {
            return new SALicSession(m_strSession).Host;
        }
    }

    /// <summary>Closes the connections that were disposed or idle too long, every interval.</summary>
    internal class ConnectionReaper : Galtarix.SAL.Common.SABackgroundWorker
    {
        private readonly SALicInterface m_Server;

        internal ConnectionReaper(SALicInterface oServer, TimeSpan oDelayTime) : base(oDelayTime, ThreadPriority.Normal)
        {
            m_Server = oServer;
            // OnStart is called only after m_Server is set, because DoWork uses it.
            OnStart();
        }

        protected override bool DoWork()
        {
            m_Server.CleanupConnections();
            return false;
        }
    }

    /// <summary>Releases the engine's licence info object.</summary>
    internal sealed class LicenseInfoWrapper : IDisposable
    {
        private readonly CLicenseInfoImp m_Info;

        internal LicenseInfoWrapper(CLicenseInfoImp oInfo)
        {
            m_Info = oInfo;
        }

        public void Dispose()
        {
            // Only a COM object is released. A null or plain managed object is left alone.
            if (m_Info != null && Marshal.IsComObject(m_Info)) Marshal.ReleaseComObject(m_Info);
        }
    }
}
