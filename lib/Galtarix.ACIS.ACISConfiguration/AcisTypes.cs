using System;
using System.Runtime.InteropServices;
using Galtarix.ACLicDefsLib;
using Galtarix.RENLETEC.Error;

namespace Galtarix.ACIS.ACISConfiguration
{
    /// <summary>What a profile is to the system (column AcisProfile.SystemProfile); several names, one value.</summary>
    public enum ProfileEnum
    {
        /// <summary>A profile of the administrator's.</summary>
        Normal = 0,
        SITE_PROFILE_ANY = Normal,
        /// <summary>Local processing: no documents go to remote sites and no licences are needed.</summary>
        SITE_PROFILE_CURRENT_LOCAL = 1,
        PROFILE_NODOCS = SITE_PROFILE_CURRENT_LOCAL,
        /// <summary>The profile of new remote sites.</summary>
        SITE_PROFILE_DEFAULT_REMOTE = 2,
        /// <summary>The central site's own profile, which no remote site is given.</summary>
        SITE_PROFILE_CURRENT_REMOTE = 3,
        PROFILE_REMOTE_PROCESS_ALL_DOCS = SITE_PROFILE_CURRENT_REMOTE,
        ACIS_PROFILE_SITE = SITE_PROFILE_CURRENT_REMOTE
    }

    /// <summary>The profile a new remote site gets (table AcisOption).</summary>
    public enum AcisOption
    {
        DefaultProfile,
        LocalProcessing,
        DefaultProfileIfLicensed,
        NoProfile
    }

    /// <summary>An error of the ACIS configuration; COMError: the code and text of a database (COM) error under it.</summary>
    public class AcisConfigException : DorvolinException
    {
        public AcisConfigException(Exception oInner) : base("ACISConfiguration", oInner)
        {
        }

        public string COMError
        {
            get { return InnerException is COMException ? string.Format("0x{0:X8} {1}", InnerException.HResult, InnerException.Message) : string.Empty; }
        }
    }

    /// <summary>A batch class of the system database (BatchDef).</summary>
    public class ACBatchClass
    {
        public int BatchClassID { get; internal set; }
        public string BatchClassName { get; internal set; }
        public string Description { get; internal set; }
    }

    /// <summary>A capture module of the installation (ModuleDef).</summary>
    public class ACModule
    {
        public string UniqueID { get; internal set; }
        public string ModuleName { get; internal set; }
        public string Description { get; internal set; }
    }

    public interface IAcisRemoteSiteInfo
    {
        string SiteGUID { get; }
        string SiteName { get; }
        bool HasLicensesAssigned { get; }
    }

    /// <summary>A remote site of this central site and the profile it has.</summary>
    public class AcisRemoteSiteInfo : IAcisRemoteSiteInfo
    {
        public string SiteGUID { get; internal set; }
        public string SiteName { get; internal set; }
        public int ProfileID { get; internal set; }
        public string ProfileName { get; internal set; }
        public bool HasLicensesAssigned { get; internal set; }
        /// <summary>When the site last began to download its configuration (UTC); MinValue: never.</summary>
        public DateTime LastDownloadStart { get; internal set; }
    }

    /// <summary>A feature licence of the licence server: what is left for remote sites, and its maximum.</summary>
    public class AcisFeatureLicense
    {
        public int LicenseID { get; internal set; }
        public string LicenseType { get; internal set; }
        public int Available { get; internal set; }
        public int Maximum { get; internal set; }
    }

    /// <summary>A volume licence of the licence server: its period and what is left of its limits.</summary>
    public class AcisVolumeLicense
    {
        public int LicenseID { get; internal set; }
        public string LicenseType { get; internal set; }
        public ACLicPeriodEnumTag Period { get; internal set; }
        public int PeriodicAvailable { get; internal set; }
        public int PeriodicMaximum { get; internal set; }
        public int AbsoluteAvailable { get; internal set; }
        public int AbsoluteMaximum { get; internal set; }
    }
}
