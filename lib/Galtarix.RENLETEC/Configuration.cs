using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Threading;
using Microsoft.Win32;

namespace Galtarix.RENLETEC.Configuration
{
    /// <summary>The product's settings as an object (the same values as AscentInfo's static members).</summary>
    public interface IAscentInfo
    {
        string ServerPath { get; }
        string LocalPath { get; }
        string ExePath { get; }
        string StationIDRaw { get; }
        string ProductVersion { get; }
        int FileVersionMajor { get; }
        int FileVersionMinor { get; }
        string DatabaseActivationPassword { get; }
        /// <summary>True when the product key stands in HKEY_LOCAL_MACHINE.</summary>
        bool AscentHKLM { get; }
        bool IsStandalone();
        string GetRegistrySettingString(string strName, string strDefault, bool bHKLM);
        void SetRegistrySetting(string strName, object oValue, bool bHKLM);
    }

    /// <summary>
    /// The product's settings, kept in the registry under the product key
    /// (HKLM\Software\Galtarix Image Products\Ascent Capture\3.0). The last argument of the
    /// registry calls forces HKEY_LOCAL_MACHINE; otherwise the hive that holds the product key is used.
    /// </summary>
    public class AscentInfo : IAscentInfo
    {
        /// <summary>The product key, under HKEY_LOCAL_MACHINE.</summary>
        public const string AscentHKLM = @"Software\Galtarix Image Products\Ascent Capture\3.0";

        private static int sm_nInstanceID = 1;

        /// <summary>The instance of a program that may run more than once on a station (1 when alone).</summary>
        public static int InstanceID
        {
            get { return sm_nInstanceID; }
            set { sm_nInstanceID = value; }
        }

        public static string ServerPath { get { return GetRegistrySetting("ServerPath", null, false) as string; } }
        public static string LocalPath { get { return GetRegistrySetting("LocalPath", null, false) as string; } }
        /// <summary>The program folder; null when not set.</summary>
        public static string ExePath { get { return GetRegistrySetting("ExePath", null, false) as string; } }
        public static string StationIDRaw { get { return GetRegistrySetting("StationID", null, false) as string; } }

        /// <summary>The station ID; the computer name when none is set.</summary>
        public static string StationID
        {
            get
            {
                string str = StationIDRaw;
                return string.IsNullOrEmpty(str) ? Environment.MachineName : str;
            }
        }

        private static FileVersionInfo FileVersion
        {
            get { return FileVersionInfo.GetVersionInfo(typeof(AscentInfo).Assembly.Location); }
        }

        public static string ProductVersion { get { return FileVersion.ProductVersion; } }
        public static int FileVersionMajor { get { return FileVersion.FileMajorPart; } }
        public static int FileVersionMinor { get { return FileVersion.FileMinorPart; } }
        public static string DatabaseActivationPassword { get { return GetRegistrySettingString("DatabaseActivationPassword", "", false); } }

        /// <summary>A standalone station keeps its server files on itself: the server path is no network share.</summary>
        public static bool IsStandalone()
        {
            string str = ServerPath;
            return !string.IsNullOrEmpty(str) && !str.StartsWith(@"\\") && !str.StartsWith("//");
        }

        private static RegistryKey Hive(bool bHKLM)
        {
            if (bHKLM) return Registry.LocalMachine;
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(AscentHKLM))
                return key != null ? Registry.LocalMachine : Registry.CurrentUser;
        }

        /// <summary>A value of the product key (a string, number or byte array as stored), or the default.</summary>
        public static object GetRegistrySetting(string strName, object oDefault, bool bHKLM)
        {
            using (RegistryKey key = Hive(bHKLM).OpenSubKey(AscentHKLM))
                return key == null ? oDefault : key.GetValue(strName, oDefault);
        }

        public static string GetRegistrySettingString(string strName, string strDefault, bool bHKLM)
        {
            object o = GetRegistrySetting(strName, strDefault, bHKLM);
            return o == null ? null : o.ToString();
        }

        public static void SetRegistrySetting(string strName, object oValue, bool bHKLM)
        {
            using (RegistryKey key = Hive(bHKLM).CreateSubKey(AscentHKLM))
                key.SetValue(strName, oValue);
        }

        /// <summary>Sets a value in a key below the product key, creating the key.</summary>
        public static void SetSubKeyValue(string strSubKey, string strName, object oValue)
        {
            using (RegistryKey key = Hive(false).CreateSubKey(AscentHKLM + "\\" + strSubKey))
                key.SetValue(strName, oValue);
        }

        /// <summary>The culture of the product's user interface: the "Language" setting, else the system's.</summary>
        public static string GetCultureInfoName()
        {
            string str = GetRegistrySettingString("Language", "", false);
            return string.IsNullOrEmpty(str) ? CultureInfo.InstalledUICulture.Name : str;
        }

        /// <summary>Gives the thread the product's user-interface culture.</summary>
        public static void SetThreadUILanguage(Thread oThread)
        {
            oThread.CurrentUICulture = CultureInfo.GetCultureInfo(GetCultureInfoName());
        }

        /// <summary>
        /// The folder below the program folder that holds the language pack of a culture (the
        /// culture's name, or its parent's), or null when none is installed.
        /// </summary>
        public static string FindLanguagePackPath(string strCultureName)
        {
            string strExe = ExePath;
            for (CultureInfo ci = CultureInfo.GetCultureInfo(strCultureName ?? ""); strExe != null && ci.Name.Length > 0; ci = ci.Parent)
            {
                if (Directory.Exists(Path.Combine(strExe, ci.Name)))
                    return ci.Name;
            }
            return null;
        }

        string IAscentInfo.ServerPath { get { return ServerPath; } }
        string IAscentInfo.LocalPath { get { return LocalPath; } }
        string IAscentInfo.ExePath { get { return ExePath; } }
        string IAscentInfo.StationIDRaw { get { return StationIDRaw; } }
        string IAscentInfo.ProductVersion { get { return ProductVersion; } }
        int IAscentInfo.FileVersionMajor { get { return FileVersionMajor; } }
        int IAscentInfo.FileVersionMinor { get { return FileVersionMinor; } }
        string IAscentInfo.DatabaseActivationPassword { get { return DatabaseActivationPassword; } }
        bool IAscentInfo.AscentHKLM { get { return Hive(false) == Registry.LocalMachine; } }
        bool IAscentInfo.IsStandalone() { return IsStandalone(); }
        string IAscentInfo.GetRegistrySettingString(string strName, string strDefault, bool bHKLM) { return GetRegistrySettingString(strName, strDefault, bHKLM); }
        void IAscentInfo.SetRegistrySetting(string strName, object oValue, bool bHKLM) { SetRegistrySetting(strName, oValue, bHKLM); }
    }
}
