// Stand-in for the ACI Service, the capture service component (ACISrvc.dll) of the internet
// server, which is not in this repository. 003 registers it under the capture service's key
// ACIS\ACI Service; the service utilities (006) load it and ask it for its description and the
// validation of its resources. Its own work, serving the internet server, is not here: it needs no
// resources and reports no errors or warnings.
using Galtarix.ACService;

namespace Galtarix.ACIS.ACIService
{
    public class ACIServiceImpl : IAscentCaptureService, IServiceInfo
    {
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
    }
}
