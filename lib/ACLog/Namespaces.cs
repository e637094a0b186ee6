// Namespace that callers import with no member used yet (016).
namespace ACLog { internal class NamespaceMarker { } }
