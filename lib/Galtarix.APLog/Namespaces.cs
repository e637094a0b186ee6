// Namespace that callers import with no member used yet (044).
namespace Galtarix.APLog { internal class NamespaceMarker { } }
