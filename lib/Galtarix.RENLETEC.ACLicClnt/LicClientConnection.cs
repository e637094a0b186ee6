using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Remoting;
using System.Runtime.Serialization.Formatters.Soap;
using System.Threading;
using ACLicInf;
using Galtarix.SAL;
using Galtarix.SAL.Client;
using Galtarix.SAL.Inf;
using Microsoft.Win32;

namespace Galtarix.RENLETEC.ACLicClnt
{
    /// <summary>The licence properties whose display names SetLicenseName sets.</summary>
    public enum LIC_PROPERTY
    {
        LICPROP_PRODUCT_NAME_ENT,
        LICPROP_PRODUCT_NAME_PAGECNT,
        LICPROP_PRODUCT_NAME_PDF_COMPRESSION,
        LICPROP_PRODUCT_NAME_VERSION_10,
        LICPROP_PRODUCT_NAME_VERSION_9,
        LICPROP_PRODUCT_NAME_MNEMONIC_FILE
    }

    /// <summary>An error of the licence server (Error: its number; 8010 and 8034: not licensed).</summary>
    public class LicClientException : Exception
    {
        public int Error { get; private set; }
        internal SALicClientErrResponseEnum ClientResponse { get; private set; }

        public LicClientException(SALicSrvException oServerException) : base(oServerException.Message, oServerException)
        {
            Error = oServerException.Error;
            ClientResponse = oServerException.ClientResponse;
        }
    }

    /// <summary>
    /// A client's connection to the licence server (part 064) over .NET Remoting, at
    /// tcp://ServerName:ServerPort/SALicInterface; both settings are under
    /// HKLM\SOFTWARE\Galtarix\SALicClient, by default this machine and the server's port 2424.
    /// </summary>
    public class LicClientConnection : IDisposable
    {
        private const string cm_strSettingsKey = @"SOFTWARE\Galtarix\SALicClient";

        private ILicInterface m_oServer;
        private string m_strName;
        private long m_lKey;
        private Guid m_oBootGuid;
        private bool m_bReconnect;

        /// <summary>The client's instance on its host; each instance is a session of its own.</summary>
        public int InstanceID { get; set; }

        /// <summary>How often a call connects again (unreachable server, one second apart; server restarted) before it fails.</summary>
        public int MaxRetries { get; set; } = 60;

        public void Init(string strName)
        {
            InitWithName(strName);
        }

        public void InitWithName(string strName)
        {
            m_strName = strName;
            m_bReconnect = true;
            Call(() => null);
        }

        public void CheckFeatureLicense(int nLicenseID, ref int nChallenge)
        {
            object[] oRefArgs;
            Execute(LicOperationEnum.CheckFeatureLicense, out oRefArgs, nLicenseID, nChallenge);
            nChallenge = (int)oRefArgs[0];
        }

        public void RequestFeatureLicense(int nLicenseID, ref int nChallenge)
        {
            object[] oRefArgs;
            Execute(LicOperationEnum.RequestFeatureLicense, out oRefArgs, nLicenseID, nChallenge);
            nChallenge = (int)oRefArgs[0];
        }

        /// <summary>At a central site: the activation code of a remote site of its own, for the remote site's challenge.</summary>
        public string GetRemoteActivationCode(string strClientSiteGuid, string strCentralSiteGuid, ref int nChallenge)
        {
            object[] oRefArgs;
            string strCode = (string)Execute(LicOperationEnum.GetRemoteActivationCode, out oRefArgs, strClientSiteGuid, strCentralSiteGuid, nChallenge);
            nChallenge = (int)oRefArgs[0];
            return strCode;
        }

        /// <summary>Hands the licence server the activation code that the central site gave this remote site.</summary>
        public void SetRemoteActivationCode(string strCode, int nChallenge, int nResponse)
        {
            object[] oRefArgs;
            Execute(LicOperationEnum.SetRemoteActivationCode, out oRefArgs, strCode, nChallenge, nResponse);
        }

        public void SetLicenseName(int nLicenseID, string strName)
        {
            object[] oRefArgs;
            Execute(LicOperationEnum.SetLicenseName, out oRefArgs, nLicenseID, strName);
        }

        /// <summary>How many licences the server holds.</summary>
        public int GetLicenseCount()
        {
            object[] oRefArgs;
            return (int)Execute(LicOperationEnum.GetLicenseCount, out oRefArgs);
        }

        /// <summary>One of the server's licences (0 to GetLicenseCount() - 1).</summary>
        public SALicenseInfo GetLicenseInfoFromIndex(int nIndex)
        {
            object[] oRefArgs;
            byte[] abInfo = (byte[])Execute(LicOperationEnum.GetLicenseInfoFromIndex, out oRefArgs, nIndex);
            return (SALicenseInfo)new SoapFormatter().Deserialize(new MemoryStream(abInfo));
        }

        /// <summary>The hosts of the clients that hold licences.</summary>
        public string[] GetHosts()
        {
            object[] oRefArgs;
            return (string[])Execute(LicOperationEnum.SA_LIC_GetActiveSession, out oRefArgs);
        }

        /// <summary>Gives back what the session holds and closes it on the server.</summary>
        public void ClientDispose()
        {
            // Nothing to close when no connection was made or the server cannot be reached.
            if (m_strName == null || m_bReconnect) return;
            object[] oRefArgs;
            Execute(LicOperationEnum.Dispose, out oRefArgs);
            Execute(LicOperationEnum.SA_LIC_ReportLicSessionClose, out oRefArgs);
            m_strName = null;
        }

        public void Dispose()
        {
            ClientDispose();
        }

        private object Execute(LicOperationEnum eOperation, out object[] oRefArgs, params object[] oArgs)
        {
            object[] oRefs = null;
            object oResult = Call(() =>
            {
                object oReturn = null;
                oRefs = null;
                ThrowOnError(m_oServer.Execute(m_lKey, m_oBootGuid, eOperation, oArgs, ref oReturn, ref oRefs));
                return oReturn;
            });
            oRefArgs = oRefs;
            return oResult;
        }

        // Opens a session first when needed; connects again when the server cannot be reached or has restarted.
        private object Call(Func<object> fnCall)
        {
            for (int nRetry = 0; ; nRetry++)
            {
                try
                {
                    if (m_bReconnect) Open();
                    return fnCall();
                }
                catch (LicClientException e) when (e.ClientResponse == SALicClientErrResponseEnum.RetryRequired && nRetry < MaxRetries)
                {
                    m_bReconnect = true;
                }
                catch (Exception e) when ((e is RemotingException || e is SocketException || e is IOException) && nRetry < MaxRetries)
                {
                    m_bReconnect = true;
                    Thread.Sleep(1000);
                }
            }
        }

        private void Open()
        {
            RegistryKey oKey = Registry.LocalMachine.OpenSubKey(cm_strSettingsKey);
            object oHost = oKey == null ? null : oKey.GetValue("ServerName");
            object oPort = oKey == null ? null : oKey.GetValue("ServerPort");
            m_oServer = (ILicInterface)Activator.GetObject(typeof(ILicInterface),
                String.Format("tcp://{0}:{1}/SALicInterface", oHost ?? Dns.GetHostName(), oPort ?? 2424));

            SALicSession oSession = new SALicSession(Dns.GetHostName()) { Instance = InstanceID };
            ThrowOnError(m_oServer.GetLicSrvKey(oSession.ToString(), m_strName, ref m_lKey, ref m_oBootGuid));
            m_bReconnect = false;
        }

        // The server answers null on success and the SOAP bytes of its exception on failure.
        private static void ThrowOnError(byte[] abError)
        {
            if (abError == null) return;
            Exception oError = (Exception)new SoapFormatter().Deserialize(new MemoryStream(abError));
            throw new LicClientException(oError as SALicSrvException ??
                new SALicSrvException(null, 7002, SALicClientErrResponseEnum.Unknown, oError.Message));
        }
    }
}
