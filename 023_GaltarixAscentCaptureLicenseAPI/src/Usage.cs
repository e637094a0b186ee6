/*
 * Answers the client query by opening a license client connection and returning its host list.
 */
using Galtarix.RENLETEC.ACLicClnt;

namespace Galtarix.AscentCapture.License.API
{
    public class Usage : IUsage
    {
        public string[] GetClients()
        {
            using (LicClientConnection lcc = new LicClientConnection())
            {
                // Initialized before querying hosts; the using block disposes the connection on
                // return or on an exception.
                lcc.Init("ACLicAPI");
                var _hosts = lcc.GetHosts();
                return _hosts;
            }
        }
    }
}
