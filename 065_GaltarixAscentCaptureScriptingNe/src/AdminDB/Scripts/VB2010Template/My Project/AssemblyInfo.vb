Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: AssemblyCopyright("Copyright %YEAR%")>
<Assembly: Guid("%ASSEMBLY_GUID%")>
