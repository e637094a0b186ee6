using System;
using System.Collections;
using System.Collections.Generic;
using Galtarix.ACIS.ACISInterface;
using Galtarix.ACLicDefsLib;

namespace Galtarix.ACIS.ACISConfiguration
{
    public interface IAcisSiteProfile
    {
        string Name { get; }
        ProfileEnum SystemProfile { get; }
    }

    public interface ISitePriority
    {
        int Priority { get; }
        Guid SiteGuid { get; }
    }

    /// <summary>
    /// An ACIS profile: the site each module of its remote sites' batches runs at, the batch
    /// classes they take, their licences and volume limits, their polling, the order of the
    /// alternate central sites. The profile manager reads and writes it whole.
    /// </summary>
    public class AcisSiteProfile : IAcisSiteProfile
    {
        private class SitePriority : ISitePriority
        {
            public int Priority { get; set; }
            public Guid SiteGuid { get; set; }
        }

        internal List<AcisProfileModule> m_oModules = new List<AcisProfileModule>();
        internal List<AcisProfileBatchClass> m_oBatchClasses = new List<AcisProfileBatchClass>();
        private List<AcisProfileFeatureLicense> m_oFeatureLicenses = new List<AcisProfileFeatureLicense>();
        private List<AcisProfileVolLicenseLimit> m_oVolumeLimits = new List<AcisProfileVolLicenseLimit>();
        private List<ISitePriority> m_oSitePriorities = new List<ISitePriority>();

        internal AcisSiteProfile()
        {
            PollingSetting = new AcisPolling();
        }

        /// <summary>A copy of a profile, with its ID (a new profile gets its own when added).</summary>
        public AcisSiteProfile(AcisSiteProfile oProfile)
        {
            Name = oProfile.Name;
            ProfileID = oProfile.ProfileID;
            CopyFrom(oProfile);
        }

        /// <summary>Takes all of another profile's settings, but its name and ID.</summary>
        public void CopyFrom(AcisSiteProfile oProfile)
        {
            SystemProfile = oProfile.SystemProfile;
            AllBatchClasses = oProfile.AllBatchClasses;
            RescanLocation = oProfile.RescanLocation;
            RetainImages = oProfile.RetainImages;
            PollingSetting = new AcisPolling(oProfile.PollingSetting);
            m_oModules = oProfile.m_oModules.ConvertAll(m => new AcisProfileModule(m));
            m_oBatchClasses = oProfile.m_oBatchClasses.ConvertAll(b => new AcisProfileBatchClass(b, this));
            m_oFeatureLicenses = oProfile.m_oFeatureLicenses.ConvertAll(f => new AcisProfileFeatureLicense(f.LicenseID, f.LicenseName, f.Count));
            m_oVolumeLimits = oProfile.m_oVolumeLimits.ConvertAll(v => new AcisProfileVolLicenseLimit(v.LicenseID, v.Period, v.PeriodicLimit, v.AbsoluteLimit));
            m_oSitePriorities = oProfile.m_oSitePriorities.ConvertAll(p => (ISitePriority)new SitePriority { Priority = p.Priority, SiteGuid = p.SiteGuid });
        }

        public int ProfileID { get; internal set; }
        public string Name { get; set; }
        public ProfileEnum SystemProfile { get; set; }
        public bool AllBatchClasses { get; set; }
        public ACIProcessLocationEnum RescanLocation { get; set; }
        public bool RetainImages { get; set; }
        public AcisPolling PollingSetting { get; private set; }

        public ICollection ModuleList
        {
            get { return m_oModules; }
        }

        public AcisProfileModule GetModuleByID(string strUniqueID)
        {
            return m_oModules.Find(m => m.UniqueID == strUniqueID);
        }

        public ICollection BatchClassList
        {
            get { return m_oBatchClasses; }
        }

        public bool ContainsBatchClass(int nBatchClassID)
        {
            return m_oBatchClasses.Exists(b => b.BatchClassID == nBatchClassID);
        }

        public void AddBatchClass(AcisProfileBatchClass oBatchClass)
        {
            m_oBatchClasses.Add(oBatchClass);
        }

        public void RemoveBatchClass(int nBatchClassID)
        {
            m_oBatchClasses.RemoveAll(b => b.BatchClassID == nBatchClassID);
        }

        public bool IsBatchRoutingOverridden(int nBatchClassID)
        {
            return m_oBatchClasses.Exists(b => b.BatchClassID == nBatchClassID && b.IsOverriden());
        }

        public ICollection FeatureLicenseList
        {
            get { return m_oFeatureLicenses; }
        }

        /// <summary>Adds the licence's count to the profile's (a new licence: with that count).</summary>
        public void AddFeatureLicense(AcisProfileFeatureLicense oLicense)
        {
            AcisProfileFeatureLicense oOwn = m_oFeatureLicenses.Find(f => f.LicenseID == oLicense.LicenseID);
            if (oOwn == null)
                m_oFeatureLicenses.Add(new AcisProfileFeatureLicense(oLicense.LicenseID, oLicense.LicenseName, oLicense.Count));
            else
                oOwn.Count += oLicense.Count;
        }

        /// <summary>Takes the licence's count off the profile's; none left: the licence goes.</summary>
        public void RemoveFeatureLicense(AcisProfileFeatureLicense oLicense)
        {
            AcisProfileFeatureLicense oOwn = m_oFeatureLicenses.Find(f => f.LicenseID == oLicense.LicenseID);
            if (oOwn != null && (oOwn.Count -= oLicense.Count) <= 0)
                m_oFeatureLicenses.Remove(oOwn);
        }

        /// <summary>The name of a licence of the profile; another licence: the name of its type.</summary>
        public string GetLicenseNameByID(int nLicenseID)
        {
            AcisProfileFeatureLicense oOwn = m_oFeatureLicenses.Find(f => f.LicenseID == nLicenseID);
            return oOwn != null ? oOwn.LicenseName : LicenseTypeName(nLicenseID);
        }

        internal static string LicenseTypeName(int nLicenseID)
        {
            return Enum.IsDefined(typeof(ACLicTypeEnumTag), nLicenseID) ? ((ACLicTypeEnumTag)nLicenseID).ToString() : nLicenseID.ToString();
        }

        public ICollection VolumeLicenseLimitList
        {
            get { return m_oVolumeLimits; }
        }

        public void ClearVolumeLicenseLimits()
        {
            m_oVolumeLimits.Clear();
        }

        public void AddVolumeLicenseLimit(AcisProfileVolLicenseLimit oLimit)
        {
            m_oVolumeLimits.Add(oLimit);
        }

        public ICollection SitePriorityList
        {
            get { return m_oSitePriorities; }
        }

        /// <summary>Gives the alternate central site its place (it replaces the site's earlier one).</summary>
        public void AddSitePriority(int nPriority, Guid oSiteGuid)
        {
            DeleteSitePriority(oSiteGuid);
            m_oSitePriorities.Add(new SitePriority { Priority = nPriority, SiteGuid = oSiteGuid });
        }

        public void DeleteSitePriority(Guid oSiteGuid)
        {
            m_oSitePriorities.RemoveAll(p => p.SiteGuid == oSiteGuid);
        }
    }

    /// <summary>How a profile's remote sites poll their central site (intervals in seconds; negative: never).</summary>
    public class AcisPolling
    {
        public AcisPolling()
        {
        }

        public AcisPolling(AcisPolling oPolling)
        {
            CentralControl = oPolling.CentralControl;
            RSAPollingStart = oPolling.RSAPollingStart;
            RSAPollingInterval = oPolling.RSAPollingInterval;
            RSARetryInterval = oPolling.RSARetryInterval;
            RSARetryUpto = oPolling.RSARetryUpto;
            RSAStatusPollingInterval = oPolling.RSAStatusPollingInterval;
        }

        public bool CentralControl { get; set; }
        public DateTime RSAPollingStart { get; set; }
        public int RSAPollingInterval { get; set; }
        public int RSARetryInterval { get; set; }
        public int RSARetryUpto { get; set; }
        public int RSAStatusPollingInterval { get; set; }
    }

    /// <summary>A module of a profile or of a batch class's overriding routing, and the site it runs at.</summary>
    public class AcisProfileModule
    {
        internal AcisProfileModule()
        {
        }

        public AcisProfileModule(AcisProfileModule oModule)
        {
            UniqueID = oModule.UniqueID;
            ModuleName = oModule.ModuleName;
            Description = oModule.Description;
            Location = oModule.Location;
            SiteGUID = oModule.SiteGUID;
        }

        public string UniqueID { get; internal set; }
        public string ModuleName { get; internal set; }
        public string Description { get; internal set; }
        public ACIProcessLocationEnum Location { get; set; }
        /// <summary>The site of the location ACIProcessLocationUser; else empty.</summary>
        public string SiteGUID { get; set; }
    }

    /// <summary>A batch class of a profile; it may override the profile's routing with its own.</summary>
    public class AcisProfileBatchClass
    {
        private readonly AcisSiteProfile m_oProfile;
        internal List<AcisProfileModule> m_oOverridden;

        /// <summary>A batch class not yet in the profile: the profile's rescan settings, no routing of its own.</summary>
        public AcisProfileBatchClass(ACBatchClass oBatchClass, AcisSiteProfile oProfile)
        {
            m_oProfile = oProfile;
            BatchClassID = oBatchClass.BatchClassID;
            BatchClassName = oBatchClass.BatchClassName;
            Description = oBatchClass.Description;
            RescanLocation = oProfile.RescanLocation;
            RetainImages = oProfile.RetainImages;
        }

        internal AcisProfileBatchClass(AcisProfileBatchClass oBatchClass, AcisSiteProfile oProfile)
        {
            m_oProfile = oProfile;
            BatchClassID = oBatchClass.BatchClassID;
            BatchClassName = oBatchClass.BatchClassName;
            Description = oBatchClass.Description;
            RescanLocation = oBatchClass.RescanLocation;
            RetainImages = oBatchClass.RetainImages;
            if (oBatchClass.m_oOverridden != null)
                m_oOverridden = oBatchClass.m_oOverridden.ConvertAll(m => new AcisProfileModule(m));
        }

        public int BatchClassID { get; private set; }
        public string BatchClassName { get; private set; }
        public string Description { get; private set; }
        public ACIProcessLocationEnum RescanLocation { get; set; }
        public bool RetainImages { get; set; }

        public bool IsOverriden()
        {
            return m_oOverridden != null && m_oOverridden.Count > 0;
        }

        /// <summary>The modules as the batch class routes them: its own routing, else the profile's.</summary>
        public ICollection ModuleList()
        {
            return IsOverriden() ? m_oOverridden : m_oProfile.ModuleList;
        }

        /// <summary>Starts the batch class's own routing as a copy of the profile's.</summary>
        public void InitOverriddenModuleList()
        {
            m_oOverridden = m_oProfile.m_oModules.ConvertAll(m => new AcisProfileModule(m));
        }

        public AcisProfileModule GetOverriddenModuleByID(string strUniqueID)
        {
            return m_oOverridden.Find(m => m.UniqueID == strUniqueID);
        }

        public void RemoveAllOverriddenModules()
        {
            m_oOverridden = null;
        }
    }

    /// <summary>A feature licence of a profile: each licensed remote site of the profile takes Count of it.</summary>
    public class AcisProfileFeatureLicense
    {
        public AcisProfileFeatureLicense(int nLicenseID, string strLicenseName, int nCount)
        {
            LicenseID = nLicenseID;
            LicenseName = strLicenseName;
            Count = nCount;
        }

        public int LicenseID { get; private set; }
        public string LicenseName { get; private set; }
        public int Count { get; set; }
    }

    /// <summary>A profile's limits on a volume licence (negative: no limit).</summary>
    public class AcisProfileVolLicenseLimit
    {
        public AcisProfileVolLicenseLimit(int nLicenseID, ACLicPeriodEnumTag ePeriod, int nPeriodicLimit, int nAbsoluteLimit)
        {
            LicenseID = nLicenseID;
            Period = ePeriod;
            PeriodicLimit = nPeriodicLimit;
            AbsoluteLimit = nAbsoluteLimit;
        }

        public int LicenseID { get; private set; }
        public ACLicPeriodEnumTag Period { get; private set; }
        public int PeriodicLimit { get; private set; }
        public int AbsoluteLimit { get; private set; }
    }
}
