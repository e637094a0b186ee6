namespace Galtarix.ACService
{
	/// <summary>
	/// Marks a capture service component: a class registered under the capture service's
	/// registry key that the service host loads. The service utilities (006) refuse a registered
	/// class that does not implement it.
	/// </summary>
	public interface IAscentCaptureService
	{
	}
}

// 054 imports the namespace of the later version of these contracts; no type is taken from it.
namespace Galtarix.ACService.Interface { internal class NamespaceMarker { } }
