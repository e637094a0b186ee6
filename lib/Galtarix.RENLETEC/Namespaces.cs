// Namespaces that parts import without taking a type from them; each needs a type to exist.
namespace Galtarix.RENLETEC.ACLogNS { internal class NamespaceMarker { } }
namespace Galtarix.RENLETEC.CommonUIComponents { internal class NamespaceMarker { } }
namespace Galtarix.RENLETEC.Database { internal class NamespaceMarker { } }
namespace Galtarix.RENLETEC.Error.Utility { internal class NamespaceMarker { } }
namespace Galtarix.RENLETEC.ErrorHandling { internal class NamespaceMarker { } }
namespace Galtarix.RENLETEC.Installers { internal class NamespaceMarker { } }
namespace Galtarix.AC_RENLETEC { internal class NamespaceMarker { } }
