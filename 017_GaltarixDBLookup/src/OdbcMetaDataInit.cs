// Mono only: registers the stand-in for the ODBC metadata that Mono's System.Data lacks
// (stubs/OdbcMetaData) when this assembly loads, before any lookup asks a connection for its schema.
using System.Runtime.CompilerServices;

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method)]
    internal sealed class ModuleInitializerAttribute : Attribute
    {
    }
}

namespace Galtarix.DBLookup
{
    internal static class OdbcMetaDataInit
    {
        [ModuleInitializer]
        internal static void Init()
        {
            Galtarix.OdbcMetaData.OdbcMetaData.Register();
        }
    }
}
