// Namespaces that the part's files import and use no member of.
namespace Galtarix.ACEngine { internal class NamespaceMarker { } }
namespace Galtarix.ACIS.Debug { internal class NamespaceMarker { } }
namespace Galtarix.ACIS.Client.Base { internal class NamespaceMarker { } }
