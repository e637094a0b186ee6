// Stands in for the ODBC metadata of System.Data (the resource System.Data.Odbc.OdbcMetaData.xml),
// which Mono's System.Data lacks: without it every OdbcConnection.GetSchema (tables, views,
// columns, data source information) throws ArgumentNullException ("xmlStream"). Register() answers
// the failed resource lookup (AppDomain.ResourceResolve) with the assembly of the NuGet package
// System.Data.Odbc, copied beside this one, which carries the same metadata. Where the framework
// has the resource (Windows), the handler is never asked. Used by 017 and 042.
using System;
using System.IO;
using System.Reflection;

namespace Galtarix.OdbcMetaData
{
    public static class OdbcMetaData
    {
        private const string ResourceName = "System.Data.Odbc.OdbcMetaData.xml";
        private static bool s_bRegistered;

        public static void Register()
        {
            lock (typeof(OdbcMetaData))
            {
                if (s_bRegistered) return;
                s_bRegistered = true;
                AppDomain.CurrentDomain.ResourceResolve += (oSender, e) => e.Name != ResourceName ? null
                    : Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(typeof(OdbcMetaData).Assembly.Location), "System.Data.Odbc.dll"));
            }
        }
    }
}
