using System;
using System.Collections;
using System.Collections.Generic;
using Galtarix.IKdoLib;

namespace Galtarix.ACIS.ACISConfiguration
{
    /// <summary>A central site of the ACIS configuration.</summary>
    public interface ICentralSiteInfo
    {
        string SiteURL { get; }
        Guid SiteGuid { get; }
        string SiteName { get; }
    }

    public interface IAcisProfileManager : IDisposable
    {
        void InitAdminExtensions();
        ICollection GetAlternateSites();
        void RemoveAlternateSite(Guid oSiteGuid);
        void AddAlternateSite(Guid oSiteGuid, string strName, string strURL);
        void UpdateAlternateSite(Guid oSiteGuid, string strName, string strURL);
        string GetCentralSiteGUID();
        string GetCentralSiteName();
        void Refresh();
        void BroadcastChangeNotification();
        ICollection GetProfiles();
        ICollection GetProfileNames();
        IAcisSiteProfile GetProfileByName(string strName);
        IAcisSiteProfile GetSystemProfile(ProfileEnum eSystemProfile);
        void AddProfile(AcisSiteProfile oProfile);
        void UpdateProfile(AcisSiteProfile oProfile, bool bLicenseChanged);
        void RemoveProfile(string strName);
        ICollection GetSites();
        IAcisRemoteSiteInfo GetSiteByID(string strSiteGUID);
        IAcisRemoteSiteInfo GetSiteByName(string strSiteName);
        void RemoveSite(string strSiteGUID);
        ArrayList GetAssignedSites(IAcisSiteProfile oProfile);
        void AssignProfileToSites(IAcisSiteProfile oProfile, ArrayList oSites);
        IEnumerable<string> GetProfilesWithBatchRoutingsToSite(string strSiteGUID);
        AcisOption GetOption();
        void SaveOption(AcisOption eOption);
        ICollection GetACBatchClassList();
        ICollection GetACModuleList();
        bool HasEnterpriseLicense();
        void LoadLicenseFromServer();
        ICollection GetAvailableFeatureLicenses();
        ICollection GetAvailableVolumeLicenses();
        int GetLicenseRemainingCountByID(int nLicenseID);
        string GetSystemLicenseName(int nLicenseID);
        int CheckForSufficientLicensing(ArrayList oSites, IAcisSiteProfile oProfile);
        int CheckForSufficientACISRemoteSiteLicensing(AcisSiteProfile oProfile, int nSites);
        int CheckProfileForSufficientLicensing(AcisSiteProfile oProfile, Hashtable oChanges, int nSites);
    }

    /// <summary>
    /// The ACIS configuration in the system database (table AcisCentralSite): the alternate central
    /// sites, which are the central sites other than the primary one. At a central site also its
    /// ACIS profiles, its remote sites and the profile each has (Sql/Admin/Schema/021_AcisProfiles.sql),
    /// and the licences its remote sites take: the licence server holds them (read when first
    /// needed, again after Refresh or LoadLicenseFromServer), and each licensed remote site takes
    /// its profile's feature licences, and a remote-site licence when its profile holds a licence
    /// other than the capture-site and scan-station ones. The profile members' database errors come as
    /// AcisConfigException.
    /// </summary>
    public partial class AcisProfileManager : IAcisProfileManager
    {
        private class CentralSiteInfo : ICentralSiteInfo
        {
            public string SiteURL { get; set; }
            public Guid SiteGuid { get; set; }
            public string SiteName { get; set; }
        }

        private static IKdoDatabase OpenDatabase()
        {
            IKdoDatabase oDatabase = new KdoDatabaseClass();
            oDatabase.Open();
            return oDatabase;
        }

        /// <summary>Opens the system database once, which makes the ACIS tables where they are missing.</summary>
        public void InitAdminExtensions()
        {
            OpenDatabase().Close();
        }

        public ICollection GetAlternateSites()
        {
            ArrayList oSites = new ArrayList();
            IKdoDatabase oDatabase = OpenDatabase();
            try
            {
                KdoRecordset oRs = oDatabase.OpenRecordset(
                    "SELECT SiteGUID, SiteName, SiteURL FROM AcisCentralSite WHERE IsPrimary = 0 ORDER BY SiteName");
                for (; !oRs.EOF; oRs.MoveNext())
                {
                    oSites.Add(new CentralSiteInfo
                    {
                        SiteGuid = new Guid(oRs.get_FieldValueString("SiteGUID")),
                        SiteName = oRs.get_FieldValueString("SiteName"),
                        SiteURL = oRs.get_FieldValueString("SiteURL")
                    });
                }
                oRs.Close();
            }
            finally
            {
                oDatabase.Close();
            }
            return oSites;
        }

        public void RemoveAlternateSite(Guid oSiteGuid)
        {
            IKdoDatabase oDatabase = OpenDatabase();
            try
            {
                KdoCommand oCommand = oDatabase.GetNewCommand(
                    "DELETE FROM AcisCentralSite WHERE SiteGUID = @SiteGUID AND IsPrimary = 0");
                oCommand.AddParameter("SiteGUID", oSiteGuid.ToString("B").ToUpperInvariant());
                oCommand.Execute(false);
            }
            finally
            {
                oDatabase.Close();
            }
        }
    }
}
