using System;
using System.Configuration;
using System.Data;
using System.IO;
using System.Reflection;

namespace Galtarix.DorvolinDb
{
    /// <summary>A .NET data provider of a DBMS that the layer connects through.</summary>
    public interface IDataProvider
    {
        Assembly Assembly { get; }
        bool IsSupportedDataProviderVersion { get; }
        IDbConnection CreateConnection();
        IDbDataParameter CreateParameter();
    }

    /// <summary>The base of the provider plug-ins (Galtarix.AlmeLia for DB2).</summary>
    public abstract class DataProvider : IDataProvider
    {
        public abstract Assembly Assembly { get; }
        public abstract bool IsSupportedDataProviderVersion { get; }
        public abstract IDbConnection CreateConnection();
        public abstract IDbDataParameter CreateParameter();

        /// <summary>
        /// True when the provider assembly's version is at least the given one; the application
        /// setting named strAppSetting, when present, gives the lowest version instead.
        /// </summary>
        protected bool CheckSupportedDataProviderVersion(string strMinimumVersion, string strAppSetting)
        {
            string strSetting = ConfigurationManager.AppSettings[strAppSetting];
            Version oMinimum = new Version(string.IsNullOrEmpty(strSetting) ? strMinimumVersion : strSetting);
            return Assembly.GetName().Version >= oMinimum;
        }
    }

    /// <summary>Names of the application settings the providers read.</summary>
    public static class AppSettings
    {
        public const string IbmDb2 = "IbmDb2";
    }

    /// <summary>Loads the provider plug-ins from the program folder; null when one is not there or does not load.</summary>
    public static class DataProviderLoader
    {
        public static IDataProvider OracleDataProvider { get { return Load("Galtarix.OracleDataProvider"); } }
        public static IDataProvider Db2DataProvider { get { return Load("Galtarix.AlmeLia"); } }

        private static IDataProvider Load(string strAssembly)
        {
            try
            {
                string strFile = Path.Combine(Path.GetDirectoryName(typeof(DataProviderLoader).Assembly.Location), strAssembly + ".dll");
                if (!File.Exists(strFile))
                    return null;
                foreach (Type oType in Assembly.LoadFrom(strFile).GetExportedTypes())
                {
                    if (typeof(DataProvider).IsAssignableFrom(oType) && !oType.IsAbstract)
                        return (IDataProvider)Activator.CreateInstance(oType);
                }
            }
            catch (Exception)
            {
                // A provider whose assembly or driver does not load counts as not loaded.
            }
            return null;
        }
    }
}
