/*
 * Declares a single operation that returns clients as an array of strings.
 */
using Galtarix.RENLETEC.ACLicClnt;

namespace Galtarix.AscentCapture.License.API
{
    public interface IUsage
    {
        string[] GetClients();
    }
}
