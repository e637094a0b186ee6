// Stand-in for the Windows network-domain wrapper of the Galtarix.PlatSDK COM library (Windows
// domains and their security IDs do not exist here): only the members the profile library reads.
namespace Galtarix.PlatSDK
{
    public interface INetDomain
    {
        string Name { get; }
        string SID { get; }
    }
}
