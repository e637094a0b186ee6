// Stand-in for the ACI Service, the capture service component (ACISrvc.dll) of the internet
// server, which is not in this repository: the central site that remote sites talk to. 003
// registers it under the capture service's key ACIS\ACI Service; the service utilities (006) load
// it and ask it for its description and the validation of its resources (it needs none and reports
// no errors or warnings). The capture service (ACSvc) starts it: it publishes IACIServer and
// IACIServerInstall (AciServer.cs) on the capture service's channel and, as no web server is here,
// serves the web handlers under /acis/ (forward.dll) at the port that ACConfig names for it.
using System.Runtime.Remoting;
using Galtarix.ACIS.IISForwarder;
using Galtarix.ACService;

namespace Galtarix.ACIS.ACIService
{
    public class ACIServiceImpl : IAscentCaptureService, IServiceInfo, IService
    {
        private IServiceUtil m_oUtil;
        private AciServer m_oServer;
        private AciServerInstall m_oInstall;
        private Forwarder m_oWeb;

        public string Key { get { return @"ACIS\ACI Service"; } }

        public string DisplayName { get { return "ACI Service"; } }

        public string Protocol { get { return "http"; } }

        public string[] Dependencies { get { return new string[0]; } }

        public bool RequiredLogonUser { get { return false; } }

        public long HelpID { get { return 0; } }

        public RequiredResource[] RequiredResources { get { return new RequiredResource[0]; } }

        public string[] ValidateErrorResources()
        {
            return new string[0];
        }

        public string[] ValidateWarningResources()
        {
            return new string[0];
        }

        public void Init(IServiceUtil oServiceUtil)
        {
            m_oUtil = oServiceUtil;
        }

        public void Start()
        {
            string strService = (string)new Config().GetACIService(null);
            m_oServer = new AciServer(m_oUtil);
            m_oInstall = new AciServerInstall(m_oServer);
            RemotingServices.Marshal(m_oServer, "IACIServer");
            RemotingServices.Marshal(m_oInstall, "IACIServerInstall");
            m_oWeb = new Forwarder(int.Parse(strService.Substring(strService.LastIndexOf(':') + 1)), m_oServer.Warning);
        }

        public void Stop()
        {
            m_oWeb.Dispose();
            RemotingServices.Disconnect(m_oInstall);
            RemotingServices.Disconnect(m_oServer);
        }
    }
}
