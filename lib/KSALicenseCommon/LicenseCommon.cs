/*
 * Holds the types that the licence client and server share: exceptions that carry a server error
 * number and the client's expected reaction, a licence record, the session key format, the WCF and
 * remoting contracts, and the operation numbers. SALicSrvException survives binary serialization
 * by writing Error and ClientResponse into SerializationInfo and reading them back in its
 * protected constructor. For WCF the exception is instead copied into SALicSrvExceptionWcf, a data
 * contract that keeps only the message, the number and the response. Errors raised without text
 * get one from DefaultMessage.
 */
using System;
using System.Runtime.Serialization;
using System.ServiceModel;
using Galtarix.SAL;
using Galtarix.SAL.Client;

namespace Galtarix.SAL
{
    /// <summary>The licence server's exceptions; they travel to the client as SOAP bytes.</summary>
    [Serializable]
    public class SAException : Exception
    {
        /// <summary>
        /// Carries only a message, with no error number.
        /// </summary>
        public SAException(string strMessage) : base(strMessage) { }
        /// <summary>
        /// Lets the binary formatter rebuild the exception from its serialized form.
        /// </summary>
        protected SAException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }

    /// <summary>
    /// A licence server error: its number (engine errors 8000-9999, the server's own 7002 and
    /// 9000-9006) and what the client should do about it.
    /// </summary>
    [Serializable]
    public class SALicSrvException : SAException
    {
        /// <summary>
        /// The private setter leaves these two values to the constructors, including the one that
        /// restores them on deserialization.
        /// </summary>
        public int Error { get; private set; }
        public SALicClientErrResponseEnum ClientResponse { get; private set; }

        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eResponse)
            : this(oSource, nError, eResponse, null) { }

        /// <summary>
        /// A null message takes the number's default text; for example 9004 with null gives "The
        /// licence server has restarted; connect again."
        /// </summary>
        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eResponse, string strMessage)
            : base(strMessage ?? DefaultMessage(nError))
        {
            Error = nError;
            ClientResponse = eResponse;
            // Source becomes the full type name of the object that raised the error; with no
            // object, the base's Source is kept.
            if (oSource != null) Source = oSource.GetType().FullName;
        }

        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eResponse, string strMessage, string strDetail)
            : this(oSource, nError, eResponse, strMessage) { }

        /// <summary>
        /// Reads back the names that GetObjectData writes; if the names differ, GetInt32 throws
        /// SerializationException.
        /// </summary>
        protected SALicSrvException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            Error = info.GetInt32("Error");
            ClientResponse = (SALicClientErrResponseEnum)info.GetInt32("ClientResponse");
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The base call stores the message and Exception's own fields; the enum is stored as
            // an int and cast back on reading.
            base.GetObjectData(info, context);
            info.AddValue("Error", Error);
            info.AddValue("ClientResponse", (int)ClientResponse);
        }

        // Texts of the errors that the server raises without a message of its own.
        private static string DefaultMessage(int nError)
        {
            // Only 9003 to 9006 have texts of their own; any other number, for example 8012, gives
            // "Licence server error 8012."
            switch (nError)
            {
                case 9003: return "The standalone licence server accepts clients of its own host only.";
                case 9004: return "The licence server has restarted; connect again.";
                case 9005: return "The licence server is up.";
                case 9006: return "More sessions from this host need the Enterprise or Standard Edition Upgrade licence.";
                default: return "Licence server error " + nError + ".";
            }
        }
    }

    /// <summary>One licence as the engine reports it.</summary>
    [Serializable]
    public class SALicenseInfo
    {
        /// <summary>
        /// Each field is set from the constructor argument in the same position, so callers must
        /// pass all twelve in order.
        /// </summary>
        public int ID;
        public string Name;
        public int FeatureCountMax;
        public int PeriodicVolumeTime;
        public int PeriodicVolumeMax;
        public int AbsoluteVolumeMax;
        public DateTime Expires;
        public int FeatureCountCurrent;
        public int PeriodicVolumeCurrent;
        public DateTime PeriodStart;
        public int AbsoluteVolumeCurrent;
        public bool SystemLicense;

        public SALicenseInfo(int nID, string strName, int nFeatureCountMax, int nPeriodicVolumeTime, int nPeriodicVolumeMax,
                             int nAbsoluteVolumeMax, DateTime dtExpires, int nFeatureCountCurrent, int nPeriodicVolumeCurrent,
                             DateTime dtPeriodStart, int nAbsoluteVolumeCurrent, bool bSystemLicense)
        {
            ID = nID; Name = strName; FeatureCountMax = nFeatureCountMax; PeriodicVolumeTime = nPeriodicVolumeTime;
            PeriodicVolumeMax = nPeriodicVolumeMax; AbsoluteVolumeMax = nAbsoluteVolumeMax; Expires = dtExpires;
            FeatureCountCurrent = nFeatureCountCurrent; PeriodicVolumeCurrent = nPeriodicVolumeCurrent;
            PeriodStart = dtPeriodStart; AbsoluteVolumeCurrent = nAbsoluteVolumeCurrent; SystemLicense = bSystemLicense;
        }
    }
}

namespace Galtarix.SAL.Client
{
    /// <summary>What a client does with a server error: RetryRequired means connect again and repeat.</summary>
    public enum SALicClientErrResponseEnum
    {
        /// <summary>
        /// As the first member, Unknown is 0 and is also the value of a field never set, such as in
        /// a new SALicSrvExceptionWcf.
        /// </summary>
        Unknown,
        LetThrow,
        Success,
        RetryRequired
    }
}

namespace Galtarix.SAL.Inf
{
    /// <summary>
    /// A client session: "host+configuration+instance+sharing"; trailing parts may be left out
    /// (a bare host name, or the server's "host+configuration" keys).
    /// </summary>
    public class SALicSession
    {
        public string Host { get; set; }
        public int ConfigurationId { get; set; }
        public int Instance { get; set; }
        public bool ApplicationSharing { get; set; }

        public SALicSession(string strSession)
        {
            // "PC7+3+2+1" gives Host PC7, ConfigurationId 3, Instance 2 and ApplicationSharing
            // true; "PC7" alone leaves 0, 0 and false. A non-numeric part makes int.Parse throw
            // FormatException, and sharing is true only for "1".
            string[] parts = strSession.Split('+');
            Host = parts[0];
            if (parts.Length > 1) ConfigurationId = int.Parse(parts[1]);
            if (parts.Length > 2) Instance = int.Parse(parts[2]);
            if (parts.Length > 3) ApplicationSharing = parts[3] == "1";
        }

        public override string ToString()
        {
            // All four parts are always written, so "PC7" comes back as "PC7+0+0+0".
            return String.Format("{0}+{1}+{2}+{3}", Host, ConfigurationId, Instance, ApplicationSharing ? 1 : 0);
        }
    }

    /// <summary>A server error as the WCF calls return it.</summary>
    [DataContract(Namespace = "sal.galtarix.com")]
    public class SALicSrvExceptionWcf
    {
        /// <summary>
        /// These three members are the only content sent, under the contract's namespace.
        /// </summary>
        [DataMember] public string Message { get; set; }
        [DataMember] public int Error { get; set; }
        [DataMember] public SALicClientErrResponseEnum ClientResponse { get; set; }

        public SALicSrvExceptionWcf() { }

        /// <summary>
        /// Copies only the message, number and response; Source and the stack trace are not
        /// carried.
        /// </summary>
        public SALicSrvExceptionWcf(SALicSrvException oException)
        {
            Message = oException.Message;
            Error = oException.Error;
            ClientResponse = oException.ClientResponse;
        }
    }

    /// <summary>The licence server's WCF contract: errors come back typed instead of as SOAP bytes.</summary>
    [ServiceContract(Namespace = "sal.galtarix.com")]
    public interface ISALicInterface
    {
        /// <summary>
        /// Results come back through ref parameters, and any server error comes back in retEx
        /// instead of as a SOAP fault.
        /// </summary>
        [OperationContract]
        void GetLicSrvKeyWithException(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid,
                                       ref SALicSrvExceptionWcf retEx);

        /// <summary>
        /// Arguments go in oArgArray; the result comes back in oReturn and changed ref arguments in
        /// oRefArgArray.
        /// </summary>
        [OperationContract]
        void ExecuteWithException(long lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray,
                                  ref object oReturn, ref object[] oRefArgArray, ref SALicSrvExceptionWcf retEx);

        /// <summary>
        /// Takes the same parameters as ExecuteWithException, plus licInfo as a ref SALicenseInfo.
        /// </summary>
        [OperationContract]
        void GetLicenseInfo(long lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray,
                            ref object oReturn, ref object[] oRefArgArray, ref SALicenseInfo licInfo,
                            ref SALicSrvExceptionWcf retEx);
    }
}

namespace ACLicInf
{
    /// <summary>
    /// The licence server's remoting contract. Both calls return null on success and the SOAP bytes
    /// of the exception on failure.
    /// </summary>
    public interface ILicInterface
    {
        /// <summary>Opens a session for a client; gives its key and the server's boot GUID.</summary>
        byte[] GetLicSrvKey(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid);

        /// <summary>Runs one operation; a boot GUID of an earlier server run gets 9004 RetryRequired.</summary>
        byte[] Execute(long lLicServerKey, Guid oBootGuid, LicOperationEnum eOperation, object[] oArgArray,
                       ref object oReturn, ref object[] oRefArgArray);

        /// <summary>The boot GUID: it changes when the server restarts.</summary>
        Guid Ping();
    }

    /// <summary>
    /// Numbered implicitly from 0 (Ping 0, GetServerDate 1, and so on), so inserting or reordering
    /// a member changes the numbers of every member after it.
    /// </summary>
    public enum LicOperationEnum
    {
        Ping,
        GetServerDate,
        GetVersion,
        GetActivationChecksum,
        GetAscentSerialNumber,
        GetDisplayAscentSerialNumber,
        GetRealDisplayAscentSerialNumber,
        IsEvaluationMode,
        RequestFeatureLicense,
        CheckFeatureLicense,
        ReleaseFeatureLicense,
        UseVolumeLicense,
        UseVolumeLicense2,
        UseVolumeLicenseWithRollover,
        UseVolumeLicenseWithRollover2,
        Activate,
        GetLicenseCount,
        GetLicenseInfoFromID,
        GetLicenseInfoFromIndex,
        SetLicenseName,
        CheckForBackgroundException,
        GetExpireSoonWarning,
        GetSystemLicenseName,
        HasLicense,
        GetMachineID,
        GetMachineIds,
        GetProductCode,
        Dispose,
        RemoteCheckOutFeature,
        RemoteCheckInFeatures,
        GetRemoteActivationCode,
        SetRemoteActivationCode,
        SetRemoteBackupActivationCode,
        ResetRemoteBackupExpiration,
        SetRemoteClientInfo,
        GetRemoteClientCount,
        GetRemoteClientInfo,
        GetRemoteClientVersion,
        GetRemoteClientFeatureCount,
        GetRemoteClientFeature,
        GetCurrentVolumeActivation,
        SetVolumeActivation,
        GetLastVolumeActivation,
        UseVolumeActivations,
        GetCurrentRemoteSiteGuid,
        GetCurrentCentralSiteGuid,
        GetLastUnlockCode,
        SetAllRemoteSitesFeatures,
        SetVolumeLimits,
        RequestClusteredFeatureLicenses,
        RequestClusteredEquivalentFeatureLicenses,
        SendAPIUsage,
        SA_LIC_GetActiveSession,
        SA_LIC_ReportLicSessionClose,
        SA_LIC_GetSessionConfiguration
    }
}
