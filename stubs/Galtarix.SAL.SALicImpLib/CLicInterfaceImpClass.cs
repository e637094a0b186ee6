// Stand-in for the licence engine COM library SALicImpLib (coclass CLicInterfaceImpClass and the
// licence info CLicenseInfoImp), which is not here. It holds no licence: every feature, seat,
// volume, activation or remote-site request is refused with the engine's "not licensed" error
// (a COMException whose HRESULT low word is 8010); information calls answer from its empty state.
// The methods are virtual, as in an imported coclass.
using System;
using System.Runtime.InteropServices;

namespace Galtarix.SAL.SALicImpLib
{
    public class CLicInterfaceImpClass
    {
        public const int NotLicensed = 8010;

        private static Exception Refused()
        {
            return new COMException("Not licensed.", unchecked((int)0x80040000) | NotLicensed);
        }

        public virtual void Init() { }
        public virtual void Dispose() { }
        public virtual void BackgroundFlush() { }
        public virtual void CheckForBackgroundException() { }

        public virtual int GetVersion() { return 0; }
        public virtual int GetActivationChecksum() { return 0; }
        public virtual int GetAscentSerialNumber() { return 0; }
        public virtual string GetDisplayAscentSerialNumber() { return ""; }
        public virtual string GetRealDisplayAscentSerialNumber() { return ""; }
        public virtual bool IsEvaluationMode() { return false; }
        public virtual string GetExpireSoonWarning() { return ""; }
        public virtual string GetMachineID() { return ""; }
        public virtual string GetProductCode() { return ""; }

        public virtual void CheckFeatureLicense(int nLicenseID, ref int nChallenge) { throw Refused(); }
        public virtual int GetLicenseEquivalencyID(int nLicenseID) { return -1; }
        public virtual bool HasLicense(int nLicenseID) { return false; }
        public virtual string GetSystemLicenseName(int nLicenseID) { throw Refused(); }
        public virtual int GetLicenseCount() { return 0; }
        public virtual CLicenseInfoImp GetLicenseInfoFromID(int nLicenseID) { throw Refused(); }
        public virtual CLicenseInfoImp GetLicenseInfoFromIndex(int nIndex) { throw Refused(); }
        // Display names are kept for licences only, and the engine holds none.
        public virtual void SetLicenseName(int nLicenseID, string strName) { }

        public virtual int UseVolumeLicense(int nLicenseID, int nUnits, ref int nChallenge) { throw Refused(); }
        public virtual int UseVolumeLicense2(int nLicenseID, int nUnits, ref string strSavedUsage, ref int nChallenge) { throw Refused(); }
        public virtual int UseVolumeLicenseWithRollover(int nLicenseID, int nUnits, out int nRolloverID, out int nRolloverUnits, ref int nChallenge)
        {
            nRolloverID = nRolloverUnits = 0;
            throw Refused();
        }
        public virtual int UseVolumeLicenseWithRollover2(int nLicenseID, int nUnits, out int nRolloverID, out int nRolloverUnits, ref string strSavedUsage, ref int nChallenge)
        {
            nRolloverID = nRolloverUnits = 0;
            throw Refused();
        }

        public virtual void Activate(string strCode) { throw Refused(); }
        public virtual string GetCurrentVolumeActivation(ref int nChallenge) { return ""; }
        public virtual void SetVolumeActivation(string strCode, int nChallenge, int nResponse) { throw Refused(); }
        public virtual string GetLastVolumeActivation() { return ""; }
        public virtual string UseVolumeActivations(string strOldCode, string strNewCode, ref int nChallenge) { throw Refused(); }
        public virtual int GetLastUnlockCode() { return 0; }

        public virtual void RemoteCheckOutFeature(string strClientSiteGuid, string strCentralSiteGuid, int nLicenseID, int nUnits, ref int nChallenge) { throw Refused(); }
        public virtual void RemoteCheckInFeatures(string strClientSiteGuid, string strCentralSiteGuid) { throw Refused(); }
        public virtual string GetRemoteActivationCode(string strClientSiteGuid, string strCentralSiteGuid, ref int nChallenge) { throw Refused(); }
        public virtual void SetRemoteActivationCode(string strCode, int nChallenge, int nResponse) { throw Refused(); }
        public virtual void SetRemoteBackupActivationCode(string strCode, int nChallenge, int nResponse) { throw Refused(); }
        public virtual void ResetRemoteBackupExpiration(int nChallenge, int nResponse) { throw Refused(); }
        public virtual void SetRemoteClientInfo(string strClientSiteGuid, string strClientSiteName, string strCentralSiteGuid) { throw Refused(); }
        public virtual int GetRemoteClientCount() { return 0; }
        public virtual void GetRemoteClientInfo(int nIndex, ref string strClientSiteGuid, ref string strClientSiteName, ref string strCentralSiteGuid) { throw Refused(); }
        public virtual int GetRemoteClientVersion(string strClientSiteGuid, string strCentralSiteGuid) { return 0; }
        public virtual int GetRemoteClientFeatureCount(string strClientSiteGuid, string strCentralSiteGuid) { return 0; }
        public virtual void GetRemoteClientFeature(string strClientSiteGuid, string strCentralSiteGuid, int nIndex, ref int nLicenseID, ref int nUnits) { throw Refused(); }
        public virtual string GetCurrentRemoteSiteGuid(ref int nChallenge) { return ""; }
        public virtual string GetCurrentCentralSiteGuid(ref int nChallenge) { return ""; }
        public virtual void SetAllRemoteSitesFeatures(string strCentralSiteGuid, string strFeatures, ref string strFirstFailedSiteGuid, ref int nChallenge) { throw Refused(); }
        public virtual void SetVolumeLimits(string strCentralSiteGuid, string strRemoteSiteGuid, string strLimits) { throw Refused(); }
    }

    /// <summary>One licence of the engine; the empty engine hands out none.</summary>
    public class CLicenseInfoImp
    {
        public int ID { get; }
        public string Name { get; }
        public int FeatureCountMax { get; }
        public int PeriodicVolumeTime { get; }
        public int PeriodicVolumeMax { get; }
        public int AbsoluteVolumeMax { get; }
        public DateTime Expires { get; }
        public int FeatureCountCurrent { get; }
        public int PeriodicVolumeCurrent { get; }
        public DateTime PeriodStart { get; }
        public int AbsoluteVolumeCurrent { get; }
        public bool SystemLicense { get; }
    }
}
