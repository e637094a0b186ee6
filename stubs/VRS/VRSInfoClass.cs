// Stand-in for the scanner driver's VRSInfo COM server (class VRSInfoClass), compiled into
// Galtarix.VrsInfo in place of its COM import. No scanner is here: the driver keeps only its active
// profile, as it does in the registry (the profile folder under HKLM Software\Galtarix\Condor
// "Path", the profile name under HKCU Software\Galtarix\Condor\1.0\Settings "Active profile
// name"), and saving a profile writes the active profile's settings (a copy of its .cps file, or an
// empty one) to the file named.
using System;
using System.IO;
using Microsoft.Win32;

namespace Galtarix.VrsInfo
{
    public class VRSInfoClass : IVRSInfoEx, VRSInfo
    {
        private const string cm_strMachineKey = @"Software\Galtarix\Condor";
        private const string cm_strUserKey = @"Software\Galtarix\Condor\1.0\Settings";
        private const string cm_strProfileExt = ".cps";

        public virtual void GetProfileFolder(ref string pbstrProfileFolder)
        {
            pbstrProfileFolder = Read(Registry.LocalMachine, cm_strMachineKey, "Path");
        }

        public virtual void GetDefaultProfile(ref string pbstrDefaultProfileName)
        {
            pbstrDefaultProfileName = Read(Registry.CurrentUser, cm_strUserKey, "Active profile name");
        }

        public virtual void SetDefaultProfile(string bstrProfileName)
        {
            Write(Registry.CurrentUser, cm_strUserKey, "Active profile name", bstrProfileName);
        }

        /// <summary>The active profile as folder and name, without the extension.</summary>
        public virtual void GetFullProfilePath(ref string pbstrProfilePath)
        {
            string strName = null, strFolder = null;
            GetDefaultProfile(ref strName);
            GetProfileFolder(ref strFolder);
            pbstrProfilePath = strName.Length == 0 ? "" : Path.Combine(strFolder, strName);
        }

        public virtual void SetFullProfilePath(string bstrProfilePath)
        {
            Write(Registry.LocalMachine, cm_strMachineKey, "Path", Path.GetDirectoryName(bstrProfilePath));
            SetDefaultProfile(Path.GetFileName(bstrProfilePath));
        }

        /// <summary>Saves the driver's settings as the profile named (a path without its extension).</summary>
        public virtual void SaveVRSProfile(string bstrProfileName)
        {
            string strActive = null;
            GetFullProfilePath(ref strActive);
            string strFile = bstrProfileName + cm_strProfileExt;
            if (strActive.Length > 0 && File.Exists(strActive + cm_strProfileExt))
            {
                if (!string.Equals(Path.GetFullPath(strActive + cm_strProfileExt), Path.GetFullPath(strFile), StringComparison.OrdinalIgnoreCase))
                    File.Copy(strActive + cm_strProfileExt, strFile, true);
            }
            else
                File.WriteAllText(strFile, "");
            ProfNotifyClass.RaiseProfileModified(strFile);
        }

        private static string Read(RegistryKey oRoot, string strKey, string strName)
        {
            using (RegistryKey oKey = oRoot.OpenSubKey(strKey))
                return oKey == null ? "" : (string)oKey.GetValue(strName, "");
        }

        private static void Write(RegistryKey oRoot, string strKey, string strName, string strValue)
        {
            using (RegistryKey oKey = oRoot.CreateSubKey(strKey))
                oKey.SetValue(strName, strValue);
        }

        /// <summary>
        /// In this stub each member from here to the end throws NotSupportedException, where the
        /// driver's COM server answers the call or acts on the scanner.
        /// </summary>
        public virtual void GetVRSScannerModel(ref string pbstrScannerModel) { throw NotHere(); }
        public virtual void GetVRSVersion(ref string pbstrVersionNumber) { throw NotHere(); }
        public virtual void GetVRSLocation(ref string pbstrLocation) { throw NotHere(); }
        public virtual void GetVRSScannerDriverName(ref string pbstrScannerDriverName) { throw NotHere(); }
        public virtual void GetVRSScannerDriverDescription(ref string pbstrScannerDriverDescription) { throw NotHere(); }
        public virtual void EnableInteractiveVRS(int bEnable) { throw NotHere(); }
        public virtual void EnableHardwareErrors(int bEnable) { throw NotHere(); }
        public virtual void GetProductCode(ref string pbstrProductCode) { throw NotHere(); }
        public virtual void CreateSource(string bstrScannerName, string bstrSourceName, string bstrSourceType) { throw NotHere(); }
        public virtual void SetSourceProperty(string bstrSourceName, string bstrSourceProperty, object vValue) { throw NotHere(); }
        public virtual void SetSourceProperties(string bstrScannerName, string bstrSourceName, bool bEnableWidthAlignment, int alignmentOption, int jpegCompression) { throw NotHere(); }
        public virtual void SetDefaultSource(string bstrScannerName, string bstrSourceName) { throw NotHere(); }
        public virtual void DeleteSource(string bstrScannerName, string bstrSourceName) { throw NotHere(); }
        public virtual void GetVRSCertifiedScannercount(ref int pScannerCount) { throw NotHere(); }
        public virtual void GetVRSCertifiedScannerName(int index, ref string pbstrScannerName) { throw NotHere(); }
        public virtual void SetDefaultScanner(string bstrScannerName) { throw NotHere(); }
        public virtual void GetDefaultScanner(ref string pbstrScannerName) { throw NotHere(); }
        public virtual void StopOnFirstPage(int bEnable) { throw NotHere(); }
        public virtual void SetStopMode2QCLater() { throw NotHere(); }
        public virtual void LoadVRSProfile(string bstrProfileName) { throw NotHere(); }
        public virtual void GetTogglePatchEnable(ref int pbEnable) { throw NotHere(); }
        public virtual void GetTogglePatchSide(ref int pbBothSides) { throw NotHere(); }
        public virtual void GetTogglePatchStartMode(ref int pbStartBitonal) { throw NotHere(); }
        public virtual void GetTogglePatchBitonalDPI(ref int pnBitonalDPI) { throw NotHere(); }

        internal static Exception NotHere()
        {
            return new NotSupportedException("No scanner is here.");
        }
    }
}
