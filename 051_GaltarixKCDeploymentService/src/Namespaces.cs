// Namespaces of the suite's engine and shared libraries that DeploymentBackgroundWorker imports
// without taking a type from them; each needs a type to exist.
namespace GaltarixCapture.KCEngineHelper { internal class NamespaceMarker { } }
namespace Galtarix.GaltarixCapture.ClientServerSharedLib.Logging { internal class NamespaceMarker { } }
namespace GaltarixCapture.Utility.ErrorReporting { internal class NamespaceMarker { } }
