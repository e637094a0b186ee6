/*
 * Reads and writes the remote-site configuration held in the system database. This covers central
 * and remote sites, profiles with their module routings, batch classes, feature licences, volume
 * limits and site priorities, and the single option row. Every database access goes through Run,
 * which opens a KdoDatabase for one piece of work, always closes it, and wraps failures as
 * AcisConfigException. Command, Query and Execute build parameterised statements from name/value
 * pairs. A profile is stored as its AcisProfile row plus child rows in five tables. WriteProfile
 * replaces those child rows wholesale and ReadProfiles rebuilds them, so the two must agree on
 * tables, columns and the batch class 0 convention for profile-level routing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Galtarix.ACIS.ACISInterface;
using Galtarix.ACLicDefsLib;
using Galtarix.IKdoLib;
using Galtarix.SAL;

namespace Galtarix.ACIS.ACISConfiguration
{
    public partial class AcisProfileManager
    {
        /// <summary>
        /// Module name passed to the licence client connection when it is initialised.
        /// </summary>
        private const string cm_strModule = "ACISConfiguration";

        // The licence server's licences; null: not read since Refresh.
        private List<SALicenseInfo> m_oLicenses;

        public void Dispose()
        {
            // Dispose only drops the cached licences. No database or licence connection is held
            // between calls.
            m_oLicenses = null;
        }

        /// <summary>Opens the system database for one piece of work; its errors come as AcisConfigException.</summary>
        private static T Run<T>(Func<KdoDatabase, T> fnWork)
        {
            try
            {
                // Open is inside the outer try, so a failure to open is wrapped as
                // AcisConfigException too.
                KdoDatabase oDatabase = new KdoDatabase();
                oDatabase.Open();
                try
                {
                    return fnWork(oDatabase);
                }
                finally
                {
                    // Close runs whether the work returns or throws, so every call gets its own
                    // connection and none is left open.
                    oDatabase.Close();
                }
            }
            catch (AcisConfigException)
            {
                // An AcisConfigException thrown by the work passes through unchanged, so nested
                // Run calls do not wrap it twice.
                throw;
            }
            catch (Exception e)
            {
                throw new AcisConfigException(e);
            }
        }

        private static void Run(Action<KdoDatabase> fnWork)
        {
            // Adapts a work item with no result to Run<T>; the 0 it returns is discarded.
            Run(oDatabase => { fnWork(oDatabase); return 0; });
        }

        /// <summary>A command with its parameters, given as name, value, name, value...</summary>
        private static KdoCommand Command(KdoDatabase oDatabase, string strSql, params object[] aoParameters)
        {
            KdoCommand oCommand = oDatabase.GetNewCommand(strSql);
            // Parameters come in pairs: the even positions are names, cast to string, and each is
            // followed by its value. For example, ("ID", 5, "Name", "X") adds @ID=5 and @Name=X.
            for (int i = 0; i < aoParameters.Length; i += 2)
                oCommand.AddParameter((string)aoParameters[i], aoParameters[i + 1]);
            return oCommand;
        }

        private static KdoRecordset Query(KdoDatabase oDatabase, string strSql, params object[] aoParameters)
        {
            return Command(oDatabase, strSql, aoParameters).OpenRecordset();
        }

        private static void Execute(KdoDatabase oDatabase, string strSql, params object[] aoParameters)
        {
            Command(oDatabase, strSql, aoParameters).Execute(false);
        }

        private static string GuidText(Guid oGuid)
        {
            // The "B" format gives the braced form, e.g. {xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx},
            // in upper case. Site GUID columns are matched as this text.
            return oGuid.ToString("B").ToUpperInvariant();
        }

        public void AddAlternateSite(Guid oSiteGuid, string strName, string strURL)
        {
            // Alternate sites are always stored with IsPrimary 0.
            Run(d => Execute(d, "INSERT INTO AcisCentralSite (SiteGUID, SiteName, SiteURL, IsPrimary) VALUES (@GUID, @Name, @URL, 0)",
                "GUID", GuidText(oSiteGuid), "Name", strName, "URL", strURL));
        }

        public void UpdateAlternateSite(Guid oSiteGuid, string strName, string strURL)
        {
            // The IsPrimary = 0 condition means a GUID belonging to the primary site updates
            // nothing.
            Run(d => Execute(d, "UPDATE AcisCentralSite SET SiteName = @Name, SiteURL = @URL WHERE SiteGUID = @GUID AND IsPrimary = 0",
                "GUID", GuidText(oSiteGuid), "Name", strName, "URL", strURL));
        }

        /// <summary>This site, the central site whose configuration this is.</summary>
        public string GetCentralSiteGUID()
        {
            // Reads the first row of SiteInfo.
            return Run(d => Query(d, "SELECT SiteGUID FROM SiteInfo").get_FieldValueString("SiteGUID"));
        }

        public string GetCentralSiteName()
        {
            return Run(d => Query(d, "SELECT SiteName FROM SiteInfo").get_FieldValueString("SiteName"));
        }

        /// <summary>Everything is read anew from the system database; the licences are read again when next needed.</summary>
        public void Refresh()
        {
            // Only the licences are cached; everything else is read from the database on each
            // call.
            m_oLicenses = null;
        }

        /// <summary>Tells the ACIS services of the configuration (ACConfig) that it has changed.</summary>
        public void BroadcastChangeNotification()
        {
            try
            {
                ACIAdmin.BroadcastChangeNotification();
            }
            catch (Exception e)
            {
                throw new AcisConfigException(e);
            }
        }

        public ICollection GetProfiles()
        {
            // "1 = 1" selects every profile. ReadProfiles appends the condition text as it stands,
            // while values travel as parameters.
            return Run(d => ReadProfiles(d, "1 = 1"));
        }

        public ICollection GetProfileNames()
        {
            // The cast relies on GetProfiles returning the List<AcisSiteProfile> built by
            // ReadProfiles.
            return ((List<AcisSiteProfile>)GetProfiles()).ConvertAll(p => p.Name);
        }

        /// <summary>The profile of that name (case ignored), or null.</summary>
        public IAcisSiteProfile GetProfileByName(string strName)
        {
            // The first of the matching profiles, ordered by name, is returned.
            List<AcisSiteProfile> oProfiles = Run(d => ReadProfiles(d, "Name = @Name", "Name", strName));
            return oProfiles.Count > 0 ? oProfiles[0] : null;
        }

        public IAcisSiteProfile GetSystemProfile(ProfileEnum eSystemProfile)
        {
            List<AcisSiteProfile> oProfiles = Run(d => ReadProfiles(d, "SystemProfile = @System", "System", eSystemProfile));
            return oProfiles.Count > 0 ? oProfiles[0] : null;
        }

        /// <summary>Adds the profile under a new ID (a name that is taken fails).</summary>
        public void AddProfile(AcisSiteProfile oProfile)
        {
            Run(d =>
            {
                // The insert, the ID lookup and the child rows are written in one transaction.
                d.BeginTransaction();
                // Only the name is inserted. The generated ID is read back by name, and
                // WriteProfile then fills the remaining columns and the child rows.
                Execute(d, "INSERT INTO AcisProfile (Name) VALUES (@Name)", "Name", oProfile.Name);
                // Sets the caller's ProfileID, which WriteProfile needs for every row it writes.
                oProfile.ProfileID = Query(d, "SELECT ProfileID FROM AcisProfile WHERE Name = @Name", "Name", oProfile.Name).get_FieldValueLong("ProfileID");
                WriteProfile(d, oProfile);
                d.CommitTransaction();
            });
        }

        /// <summary>
        /// Writes the profile over the stored one of its ID. Changed licences reach its remote sites
        /// when they next download their configuration from the ACI service.
        /// </summary>
        public void UpdateProfile(AcisSiteProfile oProfile, bool bLicenseChanged)
        {
            Run(d =>
            {
                d.BeginTransaction();
                // bLicenseChanged is not read; the licence rows are rewritten the same way as all
                // the other child rows.
                WriteProfile(d, oProfile);
                d.CommitTransaction();
            });
        }

        /// <summary>Removes the profile; its remote sites get the default remote site profile.</summary>
        public void RemoveProfile(string strName)
        {
            Run(d =>
            {
                // A name with no profile returns before any transaction starts.
                KdoRecordset oRs = Query(d, "SELECT ProfileID FROM AcisProfile WHERE Name = @Name", "Name", strName);
                if (oRs.EOF)
                    return;
                int nProfileID = oRs.get_FieldValueLong("ProfileID");
                d.BeginTransaction();
                // Child rows are deleted first, then the profile row, and then the sites that used
                // it are moved to the profile marked SITE_PROFILE_DEFAULT_REMOTE.
                DeleteProfileRows(d, nProfileID);
                Execute(d, "DELETE FROM AcisProfile WHERE ProfileID = @ID", "ID", nProfileID);
                Execute(d, "UPDATE AcisRemoteSite SET ProfileID = (SELECT ProfileID FROM AcisProfile WHERE SystemProfile = @System) WHERE ProfileID = @ID",
                    "System", ProfileEnum.SITE_PROFILE_DEFAULT_REMOTE, "ID", nProfileID);
                d.CommitTransaction();
            });
        }

        private static void DeleteProfileRows(KdoDatabase oDatabase, int nProfileID)
        {
            // These are the five child tables keyed by ProfileID. WriteProfile clears the same set
            // before reinserting, so a new child table must be added here.
            foreach (string strTable in new[] { "AcisProfileModule", "AcisProfileBatchClass", "AcisProfileFeatureLicense", "AcisProfileVolumeLimit", "AcisProfileSitePriority" })
                Execute(oDatabase, "DELETE FROM " + strTable + " WHERE ProfileID = @ID", "ID", nProfileID);
        }

        private static void WriteProfile(KdoDatabase d, AcisSiteProfile p)
        {
            AcisPolling oPolling = p.PollingSetting;
            // Updates the main row by ID. AddProfile relies on this to fill everything its insert
            // left out.
            Execute(d, "UPDATE AcisProfile SET Name = @Name, SystemProfile = @System, AllBatchClasses = @All, RescanLocation = @Rescan, " +
                "RetainImages = @Retain, CentralControl = @Central, RSAPollingStart = @Start, RSAPollingInterval = @Poll, RSARetryInterval = @Retry, " +
                "RSARetryUpto = @Upto, RSAStatusPollingInterval = @Status WHERE ProfileID = @ID",
                "Name", p.Name, "System", p.SystemProfile, "All", p.AllBatchClasses, "Rescan", p.RescanLocation, "Retain", p.RetainImages,
                "Central", oPolling.CentralControl, "Start", oPolling.RSAPollingStart, "Poll", oPolling.RSAPollingInterval,
                "Retry", oPolling.RSARetryInterval, "Upto", oPolling.RSARetryUpto, "Status", oPolling.RSAStatusPollingInterval, "ID", p.ProfileID);
            // The child rows are replaced wholesale, not merged: every module, batch class,
            // licence, limit and priority row is deleted and written again from the object.
            DeleteProfileRows(d, p.ProfileID);
            // Profile-level routing is stored with BatchClassID 0, which ReadProfiles reads back
            // through ReadModules with class 0.
            WriteModules(d, p.ProfileID, 0, p.m_oModules);
            foreach (AcisProfileBatchClass b in p.m_oBatchClasses)
            {
                Execute(d, "INSERT INTO AcisProfileBatchClass (ProfileID, BatchClassID, RescanLocation, RetainImages) VALUES (@ID, @Class, @Rescan, @Retain)",
                    "ID", p.ProfileID, "Class", b.BatchClassID, "Rescan", b.RescanLocation, "Retain", b.RetainImages);
                // A batch class's own routing is stored under its batch class ID only when it is
                // overridden; otherwise only its AcisProfileBatchClass row is written.
                if (b.IsOverriden())
                    WriteModules(d, p.ProfileID, b.BatchClassID, b.m_oOverridden);
            }
            foreach (AcisProfileFeatureLicense f in p.FeatureLicenseList)
                Execute(d, "INSERT INTO AcisProfileFeatureLicense (ProfileID, LicenseID, LicenseName, Count) VALUES (@ID, @License, @Name, @Count)",
                    "ID", p.ProfileID, "License", f.LicenseID, "Name", f.LicenseName, "Count", f.Count);
            foreach (AcisProfileVolLicenseLimit v in p.VolumeLicenseLimitList)
                Execute(d, "INSERT INTO AcisProfileVolumeLimit (ProfileID, LicenseID, Period, PeriodicLimit, AbsoluteLimit) VALUES (@ID, @License, @Period, @Periodic, @Absolute)",
                    "ID", p.ProfileID, "License", v.LicenseID, "Period", v.Period, "Periodic", v.PeriodicLimit, "Absolute", v.AbsoluteLimit);
            foreach (ISitePriority s in p.SitePriorityList)
                Execute(d, "INSERT INTO AcisProfileSitePriority (ProfileID, SiteGUID, Priority) VALUES (@ID, @GUID, @Priority)",
                    "ID", p.ProfileID, "GUID", GuidText(s.SiteGuid), "Priority", s.Priority);
        }

        private static void WriteModules(KdoDatabase d, int nProfileID, int nBatchClassID, List<AcisProfileModule> oModules)
        {
            foreach (AcisProfileModule m in oModules)
                Execute(d, "INSERT INTO AcisProfileModule (ProfileID, BatchClassID, UniqueID, Location, SiteGUID) VALUES (@ID, @Class, @Module, @Location, @Site)",
                    "ID", nProfileID, "Class", nBatchClassID, "Module", m.UniqueID, "Location", m.Location, "Site", m.SiteGUID);
        }

        private static List<AcisSiteProfile> ReadProfiles(KdoDatabase d, string strWhere, params object[] aoParameters)
        {
            List<AcisSiteProfile> oProfiles = new List<AcisSiteProfile>();
            // Child rows are queried once per profile while this recordset stays open on the same
            // database.
            for (KdoRecordset oRs = Query(d, "SELECT * FROM AcisProfile WHERE " + strWhere + " ORDER BY Name", aoParameters); !oRs.EOF; oRs.MoveNext())
            {
                AcisSiteProfile p = new AcisSiteProfile();
                p.ProfileID = oRs.get_FieldValueLong("ProfileID");
                p.Name = oRs.get_FieldValueString("Name");
                p.SystemProfile = (ProfileEnum)oRs.get_FieldValueLong("SystemProfile");
                p.AllBatchClasses = oRs.get_FieldValueLong("AllBatchClasses") != 0;
                p.RescanLocation = (ACIProcessLocationEnum)oRs.get_FieldValueLong("RescanLocation");
                p.RetainImages = oRs.get_FieldValueLong("RetainImages") != 0;
                p.PollingSetting.CentralControl = oRs.get_FieldValueLong("CentralControl") != 0;
                // RSAPollingStart is converted from the raw field value instead of a typed getter.
                p.PollingSetting.RSAPollingStart = Convert.ToDateTime(oRs.get_FieldValue("RSAPollingStart"));
                p.PollingSetting.RSAPollingInterval = oRs.get_FieldValueLong("RSAPollingInterval");
                p.PollingSetting.RSARetryInterval = oRs.get_FieldValueLong("RSARetryInterval");
                p.PollingSetting.RSARetryUpto = oRs.get_FieldValueLong("RSARetryUpto");
                p.PollingSetting.RSAStatusPollingInterval = oRs.get_FieldValueLong("RSAStatusPollingInterval");
                p.m_oModules = ReadModules(d, p.ProfileID, 0, false);
                // The inner join with BatchDef leaves out stored batch classes whose BatchDef row
                // no longer exists. An empty AcisProfileBatchClass table means the profile has no
                // batch classes.
                for (KdoRecordset b = Query(d, "SELECT c.*, Name, Description FROM AcisProfileBatchClass c JOIN BatchDef ON BatchDefID = BatchClassID WHERE ProfileID = @ID", "ID", p.ProfileID); !b.EOF; b.MoveNext())
                {
                    AcisProfileBatchClass oBatchClass = new AcisProfileBatchClass(new ACBatchClass
                    {
                        BatchClassID = b.get_FieldValueLong("BatchClassID"),
                        BatchClassName = b.get_FieldValueString("Name"),
                        Description = b.get_FieldValueString("Description")
                    }, p);
                    oBatchClass.RescanLocation = (ACIProcessLocationEnum)b.get_FieldValueLong("RescanLocation");
                    oBatchClass.RetainImages = b.get_FieldValueLong("RetainImages") != 0;
                    // Reads only the stored rows for this batch class; an empty list means it has
                    // no routing of its own.
                    oBatchClass.m_oOverridden = ReadModules(d, p.ProfileID, oBatchClass.BatchClassID, true);
                    p.AddBatchClass(oBatchClass);
                }
                for (KdoRecordset f = Query(d, "SELECT * FROM AcisProfileFeatureLicense WHERE ProfileID = @ID", "ID", p.ProfileID); !f.EOF; f.MoveNext())
                    p.AddFeatureLicense(new AcisProfileFeatureLicense(f.get_FieldValueLong("LicenseID"), f.get_FieldValueString("LicenseName"), f.get_FieldValueLong("Count")));
                for (KdoRecordset v = Query(d, "SELECT * FROM AcisProfileVolumeLimit WHERE ProfileID = @ID", "ID", p.ProfileID); !v.EOF; v.MoveNext())
                    p.AddVolumeLicenseLimit(new AcisProfileVolLicenseLimit(v.get_FieldValueLong("LicenseID"), (ACLicPeriodEnumTag)v.get_FieldValueLong("Period"),
                        v.get_FieldValueLong("PeriodicLimit"), v.get_FieldValueLong("AbsoluteLimit")));
                for (KdoRecordset s = Query(d, "SELECT * FROM AcisProfileSitePriority WHERE ProfileID = @ID", "ID", p.ProfileID); !s.EOF; s.MoveNext())
                    p.AddSitePriority(s.get_FieldValueLong("Priority"), new Guid(s.get_FieldValueString("SiteGUID")));
                oProfiles.Add(p);
            }
            return oProfiles;
        }

        /// <summary>A routing: every module with its stored site (bOwn: only the stored ones, a batch class's own routing).</summary>
        private static List<AcisProfileModule> ReadModules(KdoDatabase d, int nProfileID, int nBatchClassID, bool bOwn)
        {
            List<AcisProfileModule> oModules = new List<AcisProfileModule>();
            // With bOwn false the LEFT JOIN lists every ModuleDef row, with the stored Location
            // and SiteGUID where a row exists for the profile and class. With bOwn true the inner
            // join keeps only the modules that have stored rows.
            for (KdoRecordset m = Query(d, "SELECT ModuleDef.UniqueID, Name, Description, Location, SiteGUID FROM ModuleDef " + (bOwn ? "" : "LEFT ") +
                "JOIN AcisProfileModule p ON p.UniqueID = ModuleDef.UniqueID AND ProfileID = @ID AND BatchClassID = @Class ORDER BY ModuleDefID",
                "ID", nProfileID, "Class", nBatchClassID); !m.EOF; m.MoveNext())
            {
                oModules.Add(new AcisProfileModule
                {
                    UniqueID = m.get_FieldValueString("UniqueID"),
                    ModuleName = m.get_FieldValueString("Name"),
                    Description = m.get_FieldValueString("Description"),
                    Location = (ACIProcessLocationEnum)m.get_FieldValueLong("Location"),
                    SiteGUID = m.get_FieldValueString("SiteGUID")
                });
            }
            return oModules;
        }

        public ICollection GetSites()
        {
            return Run(d => ReadSites(d, "1 = 1"));
        }

        private static List<AcisRemoteSiteInfo> ReadSites(KdoDatabase d, string strWhere, params object[] aoParameters)
        {
            List<AcisRemoteSiteInfo> oSites = new List<AcisRemoteSiteInfo>();
            // The LEFT JOIN keeps sites whose ProfileID matches no profile; they get no profile
            // name.
            for (KdoRecordset oRs = Query(d, "SELECT s.*, Name FROM AcisRemoteSite s LEFT JOIN AcisProfile p ON p.ProfileID = s.ProfileID WHERE " + strWhere +
                " ORDER BY SiteName", aoParameters); !oRs.EOF; oRs.MoveNext())
            {
                // A null LastDownloadStart becomes DateTime.MinValue instead of being converted.
                object oDownload = oRs.get_FieldValue("LastDownloadStart");
                oSites.Add(new AcisRemoteSiteInfo
                {
                    SiteGUID = oRs.get_FieldValueString("SiteGUID"),
                    SiteName = oRs.get_FieldValueString("SiteName"),
                    ProfileID = oRs.get_FieldValueLong("ProfileID"),
                    ProfileName = oRs.get_FieldValueString("Name"),
                    HasLicensesAssigned = oRs.get_FieldValueLong("HasLicensesAssigned") != 0,
                    LastDownloadStart = oDownload == null ? DateTime.MinValue : Convert.ToDateTime(oDownload)
                });
            }
            return oSites;
        }

        public IAcisRemoteSiteInfo GetSiteByID(string strSiteGUID)
        {
            // Find with an always-true predicate returns the first match, or null when no site
            // matches.
            return Run(d => ReadSites(d, "SiteGUID = @GUID", "GUID", strSiteGUID)).Find(s => true);
        }

        public IAcisRemoteSiteInfo GetSiteByName(string strSiteName)
        {
            return Run(d => ReadSites(d, "SiteName = @Name", "Name", strSiteName)).Find(s => true);
        }

        public void RemoveSite(string strSiteGUID)
        {
            Run(d => Execute(d, "DELETE FROM AcisRemoteSite WHERE SiteGUID = @GUID", "GUID", strSiteGUID));
        }

        public ArrayList GetAssignedSites(IAcisSiteProfile oProfile)
        {
            // ProfileID is qualified with s because both joined tables have the column.
            return new ArrayList(Run(d => ReadSites(d, "s.ProfileID = @ID", "ID", ((AcisSiteProfile)oProfile).ProfileID)));
        }

        /// <summary>Gives the sites the profile; the site infos given say so too.</summary>
        public void AssignProfileToSites(IAcisSiteProfile oProfile, ArrayList oSites)
        {
            int nProfileID = ((AcisSiteProfile)oProfile).ProfileID;
            // The updates run one by one in a single Run without a transaction.
            Run(d =>
            {
                foreach (AcisRemoteSiteInfo oSite in oSites)
                    Execute(d, "UPDATE AcisRemoteSite SET ProfileID = @ID WHERE SiteGUID = @GUID", "ID", nProfileID, "GUID", oSite.SiteGUID);
            });
            // The site objects are updated only after Run returns, so a failed update leaves them
            // unchanged.
            foreach (AcisRemoteSiteInfo oSite in oSites)
            {
                oSite.ProfileID = nProfileID;
                oSite.ProfileName = oProfile.Name;
            }
        }

        /// <summary>The profiles that route a module to the site (in their own or a batch class's routing).</summary>
        public IEnumerable<string> GetProfilesWithBatchRoutingsToSite(string strSiteGUID)
        {
            return Run(d =>
            {
                List<string> oNames = new List<string>();
                // Only modules routed to the user location count. DISTINCT lists a profile once
                // even when several modules or batch classes route to the site.
                for (KdoRecordset oRs = Query(d, "SELECT DISTINCT Name FROM AcisProfile JOIN AcisProfileModule m ON m.ProfileID = AcisProfile.ProfileID " +
                    "WHERE Location = @User AND SiteGUID = @GUID ORDER BY Name", "User", ACIProcessLocationEnum.ACIProcessLocationUser, "GUID", strSiteGUID); !oRs.EOF; oRs.MoveNext())
                    oNames.Add(oRs.get_FieldValueString("Name"));
                return oNames;
            });
        }

        public AcisOption GetOption()
        {
            // Reads the first row of AcisOption.
            return Run(d => (AcisOption)Query(d, "SELECT NewRemoteSiteRule FROM AcisOption").get_FieldValueLong("NewRemoteSiteRule"));
        }

        public void SaveOption(AcisOption eOption)
        {
            // The update has no WHERE clause, so every row of AcisOption gets the rule.
            Run(d => Execute(d, "UPDATE AcisOption SET NewRemoteSiteRule = @Rule", "Rule", eOption));
        }

        public ICollection GetACBatchClassList()
        {
            return Run(d =>
            {
                List<ACBatchClass> oClasses = new List<ACBatchClass>();
                // Batch classes are ordered by name, while GetACModuleList orders modules by
                // ModuleDefID, the same order ReadModules uses.
                for (KdoRecordset oRs = Query(d, "SELECT BatchDefID, Name, Description FROM BatchDef ORDER BY Name"); !oRs.EOF; oRs.MoveNext())
                    oClasses.Add(new ACBatchClass
                    {
                        BatchClassID = oRs.get_FieldValueLong("BatchDefID"),
                        BatchClassName = oRs.get_FieldValueString("Name"),
                        Description = oRs.get_FieldValueString("Description")
                    });
                return oClasses;
            });
        }

        public ICollection GetACModuleList()
        {
            return Run(d =>
            {
                List<ACModule> oModules = new List<ACModule>();
                for (KdoRecordset oRs = Query(d, "SELECT UniqueID, Name, Description FROM ModuleDef ORDER BY ModuleDefID"); !oRs.EOF; oRs.MoveNext())
                    oModules.Add(new ACModule
                    {
                        UniqueID = oRs.get_FieldValueString("UniqueID"),
                        ModuleName = oRs.get_FieldValueString("Name"),
                        Description = oRs.get_FieldValueString("Description")
                    });
                return oModules;
            });
        }
    }
}
