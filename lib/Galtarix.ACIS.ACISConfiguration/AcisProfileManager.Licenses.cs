/*
 * Answers licence questions for remote-site profiles by combining two sources: the licence
 * server's licences, read through LicClientConnection and cached in m_oLicenses, and the feature
 * licence counts that licensed remote sites take through their profiles, read from the system
 * database by SiteUse. Available subtracts that site use from each licence's free count on the
 * server. The check methods multiply a profile's per-site counts by a number of sites and compare
 * the result with what is available, returning the short licence's ID or -1. Some readers load the
 * cache on demand through Licenses; others use only what was last loaded.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Galtarix.ACLicDefsLib;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.SAL;

namespace Galtarix.ACIS.ACISConfiguration
{
    public partial class AcisProfileManager
    {
        /// <summary>
        /// Only a LicClientException from the feature check means no enterprise licence; any other
        /// exception reaches the caller. The challenge value is passed by reference but is not read
        /// afterwards.
        /// </summary>
        public bool HasEnterpriseLicense()
        {
            using (LicClientConnection oConnection = new LicClientConnection())
            {
                oConnection.Init(cm_strModule);
                int nChallenge = 0;
                try
                {
                    oConnection.CheckFeatureLicense((int)ACLicTypeEnumTag.ACLIC_ENTERPRISE, ref nChallenge);
                }
                catch (LicClientException)
                {
                    return false;
                }
                return true;
            }
        }

        /// <summary>Reads the licence server's licences.</summary>
        public void LoadLicenseFromServer()
        {
            // The list is filled completely before it is stored, so a failure part way through
            // leaves the previous m_oLicenses in place.
            List<SALicenseInfo> oLicenses = new List<SALicenseInfo>();
            using (LicClientConnection oConnection = new LicClientConnection())
            {
                oConnection.Init(cm_strModule);
                for (int i = 0, n = oConnection.GetLicenseCount(); i < n; i++)
                    oLicenses.Add(oConnection.GetLicenseInfoFromIndex(i));
            }
            m_oLicenses = oLicenses;
        }

        // The licences the checks count on: read from the server when none are held.
        private List<SALicenseInfo> Licenses
        {
            get
            {
                // Null means the licences have not been read since construction, Refresh or
                // Dispose. An empty list from the server stays cached and is not read again.
                if (m_oLicenses == null)
                    LoadLicenseFromServer();
                return m_oLicenses;
            }
        }

        /// <summary>The feature licences last read from the server (none when none were read).</summary>
        public ICollection GetAvailableFeatureLicenses()
        {
            List<AcisFeatureLicense> oFeatures = new List<AcisFeatureLicense>();
            // Uses m_oLicenses as it is, without loading, so before any load the result is empty.
            // Only licences with a positive FeatureCountMax are listed, each with what is left
            // after all licensed sites' use.
            List<SALicenseInfo> oHeld = m_oLicenses ?? new List<SALicenseInfo>();
            List<(string Site, int License, int Count)> oUse = Run(d => SiteUse(d));
            foreach (SALicenseInfo l in oHeld.FindAll(l => l.FeatureCountMax > 0))
                oFeatures.Add(new AcisFeatureLicense { LicenseID = l.ID, LicenseType = l.Name, Available = Available(oHeld, oUse, l.ID, null), Maximum = l.FeatureCountMax });
            return oFeatures;
        }

        /// <summary>The volume licences last read from the server (none when none were read).</summary>
        public ICollection GetAvailableVolumeLicenses()
        {
            // A licence is listed when its periodic maximum is positive or its absolute maximum is
            // non-zero. Each available figure is the maximum less the current count; for example,
            // a periodic maximum of 500 with 120 used gives 380.
            return (m_oLicenses ?? new List<SALicenseInfo>()).FindAll(l => l.PeriodicVolumeMax > 0 || l.AbsoluteVolumeMax != 0).ConvertAll(l => new AcisVolumeLicense
            {
                LicenseID = l.ID,
                LicenseType = l.Name,
                Period = (ACLicPeriodEnumTag)l.PeriodicVolumeTime,
                PeriodicAvailable = l.PeriodicVolumeMax - l.PeriodicVolumeCurrent,
                PeriodicMaximum = l.PeriodicVolumeMax,
                AbsoluteAvailable = l.AbsoluteVolumeMax - l.AbsoluteVolumeCurrent,
                AbsoluteMaximum = l.AbsoluteVolumeMax
            });
        }

        public int GetLicenseRemainingCountByID(int nLicenseID)
        {
            List<SALicenseInfo> oHeld = Licenses;
            // No site is excluded here, so the count is what remains after every licensed site's
            // present use. It can be negative when sites take more than the server has free.
            return Available(oHeld, Run(d => SiteUse(d)), nLicenseID, null);
        }

        /// <summary>The licence's name: as the server, else a profile, names it, else its type's name.</summary>
        public string GetSystemLicenseName(int nLicenseID)
        {
            // Checks the last-loaded licences, then the first profile row that stores a name for
            // the ID, then the type name. With nothing loaded and no profile row, the type name is
            // used.
            SALicenseInfo oLicense = (m_oLicenses ?? new List<SALicenseInfo>()).Find(l => l.ID == nLicenseID);
            if (oLicense != null)
                return oLicense.Name;
            string strName = Run(d =>
            {
                KdoRecordset oRs = Query(d, "SELECT LicenseName FROM AcisProfileFeatureLicense WHERE LicenseID = @License", "License", nLicenseID);
                return oRs.EOF ? null : oRs.get_FieldValueString("LicenseName");
            });
            return strName ?? AcisSiteProfile.LicenseTypeName(nLicenseID);
        }

        /// <summary>
        /// Whether the licensed ones of the sites can take the profile's licences (their own count
        /// for them): -1, else the ID of the first licence that falls short.
        /// </summary>
        public int CheckForSufficientLicensing(ArrayList oSites, IAcisSiteProfile oProfile)
        {
            // Only sites with HasLicensesAssigned are counted and excluded. A selected site
            // without licences neither needs licences nor gives any back.
            List<string> oLicensed = new List<string>();
            foreach (AcisRemoteSiteInfo oSite in oSites)
                if (oSite.HasLicensesAssigned)
                    oLicensed.Add(oSite.SiteGUID);
            Dictionary<int, int> oCounts = new Dictionary<int, int>();
            // A second entry with the same licence ID replaces the first one's count.
            foreach (AcisProfileFeatureLicense f in ((AcisSiteProfile)oProfile).FeatureLicenseList)
                oCounts[f.LicenseID] = f.Count;
            return FirstShortfall(oCounts, oLicensed);
        }

        /// <summary>
        /// Whether the profile's licensed sites (nSites of them) can take its licences with the
        /// changes (LicenseID: AcisProfileFeatureLicense whose Count is the change): -1, else the ID
        /// of the first licence that falls short.
        /// </summary>
        public int CheckProfileForSufficientLicensing(AcisSiteProfile oProfile, Hashtable oChanges, int nSites)
        {
            Dictionary<int, int> oCounts = new Dictionary<int, int>();
            foreach (AcisProfileFeatureLicense f in oProfile.FeatureLicenseList)
                oCounts[f.LicenseID] = f.Count;
            foreach (AcisProfileFeatureLicense f in oChanges.Values)
                oCounts[f.LicenseID] = (oCounts.ContainsKey(f.LicenseID) ? oCounts[f.LicenseID] : 0) + f.Count;
            // The demand uses nSites, but the sites excluded from use are the profile's currently
            // licensed ones, so their present use is given back before comparing.
            return FirstShortfall(oCounts, LicensedSites(oProfile), nSites);
        }

        /// <summary>
        /// Whether nSites more remote-site licences are there (the profile's sites' own count for
        /// them): -1, else the remote-site licence's ID.
        /// </summary>
        public int CheckForSufficientACISRemoteSiteLicensing(AcisSiteProfile oProfile, int nSites)
        {
            const int nRemoteSite = (int)ACLicTypeEnumTag.ACLIC_ACIS_REMOTE_SITE;
            List<SALicenseInfo> oHeld = Licenses;
            // Returns -1 when nSites is 0 or less. Otherwise, with nSites 2 and 1 left, 1 < 2
            // returns the remote-site ID. A null profile gives back no site's use.
            return nSites > 0 && Available(oHeld, Run(d => SiteUse(d)), nRemoteSite, oProfile == null ? null : LicensedSites(oProfile)) < nSites ? nRemoteSite : -1;
        }

        private List<string> LicensedSites(AcisSiteProfile oProfile)
        {
            List<string> oSites = new List<string>();
            foreach (AcisRemoteSiteInfo oSite in GetAssignedSites(oProfile))
                if (oSite.HasLicensesAssigned)
                    oSites.Add(oSite.SiteGUID);
            return oSites;
        }

        /// <summary>
        /// A licence falls short when its count times nSites is positive and exceeds what is left.
        /// For example, a count of 2 over 3 sites needs 6, and 5 left returns that ID. The result
        /// is the first such key in dictionary enumeration order. An nSites below 0 means the
        /// number of given sites.
        /// </summary>
        private int FirstShortfall(Dictionary<int, int> oCounts, List<string> oSites, int nSites = -1)
        {
            if (nSites < 0)
                nSites = oSites.Count;
            List<SALicenseInfo> oHeld = Licenses;
            List<(string Site, int License, int Count)> oUse = Run(d => SiteUse(d));
            foreach (KeyValuePair<int, int> c in oCounts)
                if (c.Value * nSites > 0 && c.Value * nSites > Available(oHeld, oUse, c.Key, oSites))
                    return c.Key;
            // Each site also takes one remote-site licence whenever the counts include any
            // chargeable licence, so 3 sites need 3 of them.
            if (TakesRemoteSiteLicense(oCounts) && nSites > 0 && nSites > Available(oHeld, oUse, (int)ACLicTypeEnumTag.ACLIC_ACIS_REMOTE_SITE, oSites))
                return (int)ACLicTypeEnumTag.ACLIC_ACIS_REMOTE_SITE;
            return -1;
        }

        private static bool TakesRemoteSiteLicense(Dictionary<int, int> oCounts)
        {
            // A positive count of any licence other than the capture-site and ScanStation licences
            // makes a site take a remote-site licence.
            foreach (KeyValuePair<int, int> c in oCounts)
                if (c.Value > 0 && c.Key != (int)ACLicTypeEnumTag.ACLIC_ACIS_CAPTURE_SITE && c.Key != (int)ACLicTypeEnumTag.ACLIC_SCANSTATION)
                    return true;
            return false;
        }

        /// <summary>What the licensed remote sites take: site GUID, licence ID, count.</summary>
        private static List<(string Site, int License, int Count)> SiteUse(KdoDatabase d)
        {
            List<(string Site, int License, int Count)> oUse = new List<(string Site, int License, int Count)>();
            Dictionary<string, Dictionary<int, int>> oBySite = new Dictionary<string, Dictionary<int, int>>();
            // Rows are grouped by site and licence. When a site has two rows for the same licence,
            // the later row's count replaces the earlier one.
            for (KdoRecordset oRs = Query(d, "SELECT SiteGUID, LicenseID, Count FROM AcisRemoteSite s JOIN AcisProfileFeatureLicense f ON f.ProfileID = s.ProfileID " +
                "WHERE HasLicensesAssigned <> 0"); !oRs.EOF; oRs.MoveNext())
            {
                string strSite = oRs.get_FieldValueString("SiteGUID");
                if (!oBySite.ContainsKey(strSite))
                    oBySite[strSite] = new Dictionary<int, int>();
                oBySite[strSite][oRs.get_FieldValueLong("LicenseID")] = oRs.get_FieldValueLong("Count");
            }
            foreach (KeyValuePair<string, Dictionary<int, int>> s in oBySite)
            {
                foreach (KeyValuePair<int, int> c in s.Value)
                    oUse.Add((s.Key, c.Key, c.Value));
                // This adds the one remote-site licence a site takes on top of its feature counts,
                // using the same rule as FirstShortfall.
                if (TakesRemoteSiteLicense(s.Value))
                    oUse.Add((s.Key, (int)ACLicTypeEnumTag.ACLIC_ACIS_REMOTE_SITE, 1));
            }
            return oUse;
        }

        /// <summary>What is left of a licence for remote sites: the server's free count less what the sites (but the ones given) take.</summary>
        private static int Available(List<SALicenseInfo> oHeld, List<(string Site, int License, int Count)> oUse, int nLicenseID, List<string> oExcluded)
        {
            SALicenseInfo oLicense = oHeld.Find(l => l.ID == nLicenseID);
            // An ID that is not among the held licences starts at 0, so any site use makes the
            // result negative.
            int nAvailable = oLicense == null ? 0 : oLicense.FeatureCountMax - oLicense.FeatureCountCurrent;
            foreach (var u in oUse)
                if (u.License == nLicenseID && (oExcluded == null || !oExcluded.Contains(u.Site)))
                    nAvailable -= u.Count;
            return nAvailable;
        }
    }
}
