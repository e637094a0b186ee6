using System;
using System.Collections;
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

    public interface IAcisProfileManager
    {
        void InitAdminExtensions();
        ICollection GetAlternateSites();
        void RemoveAlternateSite(Guid oSiteGuid);
    }

    /// <summary>
    /// The ACIS configuration in the system database (table AcisCentralSite): the alternate central
    /// sites, which are the central sites other than the primary one.
    /// </summary>
    public class AcisProfileManager : IAcisProfileManager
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
