using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;
using Galtarix.VBA.Interop;

namespace Galtarix.PrivateProfileData
{
    /// <summary>
    /// User profiles, groups and their rights in the admin database (tables of Sql/Admin/Schema/100_Profiles.sql),
    /// and the login of one session. A right is an item ID (RightID) of a rights table (TableType);
    /// a user has it when it is given to the user, to a group the user belongs to or to Everyone.
    /// A user with the Administration right (module "1") has every right. With user profiles
    /// turned off, every login passes as the administrator.
    /// </summary>
    public class ProfileData : IDisposable
    {
        private const int kModuleTable = 1;
        private const string kAdministration = "1";
        private const int kAdminProfile = 1, kNoneGroup = GroupInfo.None;
        private const string cm_strProfileCols = "ProfileKey, UserID, Name, Description, Password, ReadOnly, Linked, DomainID, SID, Connected, IsTemp, Special";

        // The profiles a user's rights come from: the user, its groups and Everyone.
        private const string cm_strProfilesOf = "(SELECT @k UNION SELECT GroupKey FROM ProfileMember WHERE UserKey = @k UNION SELECT ProfileKey FROM Profile WHERE Special = 2)";

        private ProfileDb m_oDb;

        public bool IsCurrentlyLoggedin { get; private set; }
        public string UserName { get; private set; }
        public string UserID { get; private set; }
        public string UserDescription { get; private set; }
        public int UserProfileID { get; private set; }
        /// <summary>True when the user logged in with a profile's own password, not through single sign-on.</summary>
        public bool IsLocalLogin { get; private set; }

        /// <summary>Opens the admin database (the database layer gives a new one the profile tables, with the administrator).</summary>
        public void InitProfileData()
        {
            if (m_oDb == null)
                m_oDb = new ProfileDb();
        }

        /// <summary>Prepares the profiles for their setup: the same as InitProfileData.</summary>
        public void InitUserProfilesSetup()
        {
            InitProfileData();
        }

        public bool EnableUserProfiles
        {
            get { return GetSetting("EnableUserProfiles"); }
            set { SetSetting("EnableUserProfiles", value); }
        }

        public bool EnableSingleSignOn
        {
            get { return GetSetting("EnableSingleSignOn"); }
            set { SetSetting("EnableSingleSignOn", value); }
        }

        // ---- Login ----

        /// <summary>
        /// Logs in the user with the password. An empty user ID with single sign-on on logs in the
        /// linked profile of the account this program runs under. A failed login leaves the session as it was.
        /// </summary>
        public bool ValidateUser(string sUserID, string sPwd)
        {
            UserInfo oUser;
            bool bLocal = true;
            if (!EnableUserProfiles)
                oUser = First(Users("Special = @s", "@s", kAdminProfile));
            else if (string.IsNullOrEmpty(sUserID) && EnableSingleSignOn)
            {
                oUser = First(Users("IsGroup = 0 AND Linked = 1 AND UserID = @id", "@id", Environment.UserName));
                bLocal = false;
            }
            else
            {
                oUser = First(Users("IsGroup = 0 AND Linked = 0 AND UserID = @id", "@id", sUserID ?? ""));
                if (oUser != null && !PasswordMatches(sPwd, oUser.UserPwd))
                    oUser = null;
            }
            if (oUser == null)
                return false;
            Load(oUser.Name, oUser.Description, oUser.PrimaryKey, oUser.UserID);
            IsLocalLogin = bLocal;
            return true;
        }

        /// <summary>Sets the logged-in user without a password check.</summary>
        public void Load(string userName, string userDescription, int userProfileId, string userId)
        {
            UserName = userName;
            UserDescription = userDescription;
            UserProfileID = userProfileId;
            UserID = userId;
            IsLocalLogin = true;
            IsCurrentlyLoggedin = true;
        }

        public void Logout()
        {
            IsCurrentlyLoggedin = false;
            UserName = UserID = UserDescription = null;
            UserProfileID = 0;
        }

        /// <summary>Sets a new password when the old one is right.</summary>
        public bool ChangePassword(string sUserID, string sOldPwd, string sNewPwd)
        {
            UserInfo oUser = First(Users("IsGroup = 0 AND Linked = 0 AND UserID = @id", "@id", sUserID ?? ""));
            if (oUser == null || !PasswordMatches(sOldPwd, oUser.UserPwd))
                return false;
            m_oDb.Exec("UPDATE Profile SET Password = @p WHERE ProfileKey = @k", "@p", HashPassword(sNewPwd), "@k", oUser.PrimaryKey);
            return true;
        }

        // ---- Rights ----

        /// <summary>Whether the logged-in user has the right.</summary>
        public bool HasRight(int lTableType, string strRightID)
        {
            return IsCurrentlyLoggedin && DoesProfileHaveRight(UserProfileID, lTableType, strRightID);
        }

        /// <summary>Whether the profile has the right itself, through its groups or Everyone, or is an administrator.</summary>
        public bool DoesProfileHaveRight(int lProfKey, int lTableType, string strRightID)
        {
            return m_oDb.Value("SELECT 1 FROM ProfileRights WHERE ProfileKey IN " + cm_strProfilesOf +
                " AND ((TableType = @t AND RightID = @r) OR (TableType = @mt AND RightID = @adm))",
                "@k", lProfKey, "@t", lTableType, "@r", strRightID ?? "", "@mt", kModuleTable, "@adm", kAdministration) != null;
        }

        private const string cm_strUsersWithRight = "SELECT u.ProfileKey FROM Profile u WHERE u.IsGroup = 0 AND EXISTS (SELECT 1 FROM ProfileRights r WHERE r.TableType = {0} AND r.RightID = {1} AND r.ProfileKey IN (SELECT u.ProfileKey UNION SELECT GroupKey FROM ProfileMember WHERE UserKey = u.ProfileKey UNION SELECT ProfileKey FROM Profile WHERE Special = 2))";

        /// <summary>True when no user is given the right (itself, through a group or Everyone).</summary>
        public bool NoUsersAssignedToItem(int lTableType, string strItemID)
        {
            return m_oDb.Value(string.Format(cm_strUsersWithRight, "@t", "@r"), "@t", lTableType, "@r", strItemID ?? "") == null;
        }

        /// <summary>True when no user is given both rights.</summary>
        public bool NoUsersWithTwoRights(int lTbType1, string strItemID1, int lTbType2, string strItemID2)
        {
            return m_oDb.Value(string.Format(cm_strUsersWithRight, "@t1", "@r1") + " INTERSECT " + string.Format(cm_strUsersWithRight, "@t2", "@r2"),
                "@t1", lTbType1, "@r1", strItemID1 ?? "", "@t2", lTbType2, "@r2", strItemID2 ?? "") == null;
        }

        public void AddProfileRight(int lProfKey, int lTbType, string strRightID)
        {
            m_oDb.Exec("INSERT OR IGNORE INTO ProfileRights (ProfileKey, TableType, RightID) VALUES (@k, @t, @r)", "@k", lProfKey, "@t", lTbType, "@r", strRightID);
        }

        public void RemoveProfileRight(int sProfKey, int lTbType, string strRightID)
        {
            m_oDb.Exec("DELETE FROM ProfileRights WHERE ProfileKey = @k AND TableType = @t AND RightID = @r", "@k", sProfKey, "@t", lTbType, "@r", strRightID);
        }

        /// <summary>Registers a new item of the table and gives its right to the table's default group.</summary>
        public void LinkToDefaultGroupForNewItem(int lTableType, string strRightID)
        {
            m_oDb.Exec("procLinkToDefaultGroup", "@lTableType", lTableType, "@strRightID", strRightID, "@bDeleteRelationships", 1);
        }

        /// <summary>The profiles the right is given to directly.</summary>
        public UserInfoColl GetAssignedUsersColl(int lTbType, string strRightID) { return Users("IsGroup = 0 AND ProfileKey IN " + cm_strGiven, "@t", lTbType, "@r", strRightID); }
        public UserInfoColl GetAvailableUsersColl(int lTbType, string strRightID) { return Users("IsGroup = 0 AND ProfileKey NOT IN " + cm_strGiven, "@t", lTbType, "@r", strRightID); }
        public GroupInfoColl GetAssignedGroupsColl(int lTbType, string strRightID) { return Groups("IsGroup = 1 AND ProfileKey IN " + cm_strGiven, "@t", lTbType, "@r", strRightID); }
        public GroupInfoColl GetAvailableGroupsColl(int lTbType, string strRightID) { return Groups("IsGroup = 1 AND Special <> 3 AND ProfileKey NOT IN " + cm_strGiven, "@t", lTbType, "@r", strRightID); }
        private const string cm_strGiven = "(SELECT ProfileKey FROM ProfileRights WHERE TableType = @t AND RightID = @r)";

        /// <summary>The items of the table given to the profile directly.</summary>
        public RightItemColl GetAssignedRightItemsColl(int lProfileKey, int lTbType)
        {
            return RightItems("SELECT r.RightID, COALESCE(i.Name, r.RightID), i.Description, COALESCE(i.Deleted, 0) FROM ProfileRights r " +
                "LEFT JOIN ProfileRightItem i ON i.TableType = r.TableType AND i.RightID = r.RightID WHERE r.ProfileKey = @k AND r.TableType = @t ORDER BY r.RightID", lProfileKey, lTbType);
        }

        /// <summary>The items of the table not given to the profile directly.</summary>
        public RightItemColl GetAvailabledRightItemsColl(int lProfileKey, int lTbType)
        {
            return RightItems("SELECT RightID, Name, Description, Deleted FROM ProfileRightItem i WHERE TableType = @t AND Deleted = 0 AND NOT EXISTS " +
                "(SELECT 1 FROM ProfileRights r WHERE r.ProfileKey = @k AND r.TableType = i.TableType AND r.RightID = i.RightID) ORDER BY RightID", lProfileKey, lTbType);
        }

        /// <summary>The name of the group that gets the rights on new items of the table (the None group when there is none).</summary>
        public string GetDefaultGroup(int lTbType)
        {
            return GetGroupInfo(GetDefaultGroupID(lTbType)).Name;
        }

        public int GetDefaultGroupID(int lTbType)
        {
            return Convert.ToInt32(m_oDb.Value("SELECT GroupKey FROM ProfileDefaultGroup WHERE TableType = @t", "@t", lTbType)
                ?? m_oDb.Value("SELECT ProfileKey FROM Profile WHERE Special = @s", "@s", kNoneGroup));
        }

        /// <summary>Sets the default group by name; sName comes back as the group's stored name.</summary>
        public void SetDefaultGroup(int lTbType, ref string sName)
        {
            GroupInfo oGroup = GroupNamed(sName);
            if (oGroup == null)
                throw new ArgumentException("No group is named " + sName + ".", "sName");
            int lKey = oGroup.PrimaryKey;
            SetDefaultGroupID(lTbType, ref lKey);
            sName = oGroup.Name;
        }

        public void SetDefaultGroupID(int lTbType, ref int lGroupPrimaryKey)
        {
            m_oDb.Exec("INSERT OR REPLACE INTO ProfileDefaultGroup (TableType, GroupKey) VALUES (@t, @g)", "@t", lTbType, "@g", lGroupPrimaryKey);
        }

        // ---- Users and groups ----

        public UserInfoColl GetUsersColl() { return Users("IsGroup = 0"); }
        public GroupInfoColl GetGroupsColl() { return Groups("IsGroup = 1"); }
        public UserInfoColl GetLinkedUsersColl() { return Users("IsGroup = 0 AND Linked = 1"); }
        public UserInfoColl GetUnlinkedUsersColl() { return Users("IsGroup = 0 AND Linked = 0"); }
        public GroupInfoColl GetLinkedGroupsColl() { return Groups("IsGroup = 1 AND Linked = 1"); }
        public GroupInfoColl GetUnlinkedGroupsColl() { return Groups("IsGroup = 1 AND Linked = 0"); }

        public GroupInfoColl GetLinkedGroupColl(ref DomainInfo oDomain)
        {
            return Groups("IsGroup = 1 AND Linked = 1 AND DomainID = @d", "@d", oDomain.DomainID);
        }

        /// <summary>The groups the user was added to (Everyone and None take no members).</summary>
        public GroupInfoColl GetMemberGroupsColl(int lProfileKey) { return Groups("IsGroup = 1 AND ProfileKey IN (SELECT GroupKey FROM ProfileMember WHERE UserKey = @k)", "@k", lProfileKey); }
        public GroupInfoColl GetNonMemberGroupsColl(int lProfileKey) { return Groups("IsGroup = 1 AND Special = 0 AND ProfileKey NOT IN (SELECT GroupKey FROM ProfileMember WHERE UserKey = @k)", "@k", lProfileKey); }
        public UserInfoColl GetMemberUsersColl(int lProfileKey) { return Users("IsGroup = 0 AND ProfileKey IN (SELECT UserKey FROM ProfileMember WHERE GroupKey = @k)", "@k", lProfileKey); }
        public UserInfoColl GetNonMemberUsersColl(int lProfileKey) { return Users("IsGroup = 0 AND ProfileKey NOT IN (SELECT UserKey FROM ProfileMember WHERE GroupKey = @k)", "@k", lProfileKey); }

        public void AddUserGroupRelationship(int lUser, int lGroup)
        {
            m_oDb.Exec("INSERT OR IGNORE INTO ProfileMember (GroupKey, UserKey) VALUES (@g, @u)", "@g", lGroup, "@u", lUser);
        }

        public void RemoveUserGroupRelationhip(int lUser, int lGroup)
        {
            m_oDb.Exec("DELETE FROM ProfileMember WHERE GroupKey = @g AND UserKey = @u", "@g", lGroup, "@u", lUser);
        }

        public UserInfo GetUserInfo(int lKey) { return First(Users("IsGroup = 0 AND ProfileKey = @k", "@k", lKey)); }
        public UserInfo GetUserInfoByID(string strUserID) { return First(Users("IsGroup = 0 AND UserID = @id", "@id", strUserID ?? "")); }
        public GroupInfo GetGroupInfo(int lKey) { return First(Groups("IsGroup = 1 AND ProfileKey = @k", "@k", lKey)); }
        private GroupInfo GroupNamed(string sName) { return First(Groups("IsGroup = 1 AND Name = @n", "@n", sName ?? "")); }

        /// <summary>Adds a user; the password is kept as a salted hash. An empty user ID, or one taken in any letter case, is refused.</summary>
        public UserInfo AddUser(string strUserID, string sPwd, string sName, string sDesc, bool bLinked, int lDomainID, string strSID, bool bTemp)
        {
            if (string.IsNullOrEmpty(strUserID) || GetUserInfoByID(strUserID) != null)
                throw new ArgumentException(string.IsNullOrEmpty(strUserID) ? "A user needs a user ID." : "A user already has the ID " + strUserID + ".", "strUserID");
            return GetUserInfo(m_oDb.Insert("INSERT INTO Profile (IsGroup, UserID, Name, Description, Password, Linked, DomainID, SID, IsTemp) VALUES (0, @id, @n, @d, @p, @l, @dom, @sid, @tmp)",
                "@id", strUserID, "@n", sName ?? strUserID, "@d", sDesc, "@p", HashPassword(sPwd), "@l", bLinked, "@dom", lDomainID, "@sid", strSID, "@tmp", bTemp));
        }

        public GroupInfo AddGroup(string sName, string sDesc, bool bLinked, int lDomainID, string strSID)
        {
            if (GroupNamed(sName) != null)
                throw new ArgumentException("A group is already named " + sName + ".", "sName");
            return GetGroupInfo(m_oDb.Insert("INSERT INTO Profile (IsGroup, Name, Description, Linked, DomainID, SID) VALUES (1, @n, @d, @l, @dom, @sid)",
                "@n", sName, "@d", sDesc, "@l", bLinked, "@dom", lDomainID, "@sid", strSID));
        }

        /// <summary>Adds the domain account as a linked profile; oUser comes back as the stored profile.</summary>
        public void LinkUser(ref UserInfo oUser)
        {
            oUser = AddUser(oUser.UserID, null, oUser.Name, oUser.Description, true, oUser.DomainID, oUser.SID, false);
        }

        public void LinkGroup(ref GroupInfo oGroup)
        {
            oGroup = AddGroup(oGroup.Name, oGroup.Description, true, oGroup.DomainID, oGroup.SID);
        }

        public void LinkUserFromADsPath(ref string oADsPAth) { throw new NotSupportedException("There is no directory service on this machine to find " + oADsPAth + " in."); }
        public void LinkGroupFromADsPath(ref string oADsPAth) { throw new NotSupportedException("There is no directory service on this machine to find " + oADsPAth + " in."); }

        /// <summary>
        /// Would remove the linked profiles that their domain no longer knows; no domain can be
        /// asked here, so none is removed and the result is false (nothing changed).
        /// </summary>
        public bool UpdateLinkedUsers(ref UserInfoColl oDeletedUsers) { return false; }
        public bool UpdateLinkedGroups(ref GroupInfoColl oDeletedGroups) { return false; }

        public void DeleteAllLinkedProfiles()
        {
            m_oDb.Exec("DELETE FROM Profile WHERE Linked = 1 AND ReadOnly = 0");
            DeleteOrphans();
        }

        /// <summary>Deletes the user with its memberships and rights; read-only profiles (the administrator) stay.</summary>
        public void DeleteUser(int lKey)
        {
            m_oDb.Exec("DELETE FROM Profile WHERE ProfileKey = @k AND IsGroup = 0 AND ReadOnly = 0", "@k", lKey);
            DeleteOrphans();
        }

        /// <summary>Deletes the group with its memberships and rights; Everyone and None stay.</summary>
        public void DeleteGroup(int lKey)
        {
            m_oDb.Exec("DELETE FROM Profile WHERE ProfileKey = @k AND IsGroup = 1 AND ReadOnly = 0", "@k", lKey);
            DeleteOrphans();
        }

        /// <summary>Updates the user; no password (null) or the stored one (as UserInfo.UserPwd reads it) leaves it unchanged.</summary>
        public void UpdateUser(int lProfKey, string strUserID, string sPwd, string sName, string sDesc)
        {
            UserInfo oUser = GetUserInfo(lProfKey);
            m_oDb.Exec("UPDATE Profile SET UserID = @id, Name = @n, Description = @d, Password = @p WHERE ProfileKey = @k",
                "@id", strUserID, "@n", sName, "@d", sDesc, "@p", sPwd == null || sPwd == oUser.UserPwd ? oUser.UserPwd : HashPassword(sPwd), "@k", lProfKey);
        }

        public void UpdateGroup(int lProfKey, string sName, string sDesc)
        {
            m_oDb.Exec("UPDATE Profile SET Name = @n, Description = @d WHERE ProfileKey = @k AND IsGroup = 1", "@n", sName, "@d", sDesc, "@k", lProfKey);
        }

        /// <summary>The user ID of the built-in administrator.</summary>
        public string GetAdminID()
        {
            return (string)m_oDb.Value("SELECT UserID FROM Profile WHERE Special = @s", "@s", kAdminProfile);
        }

        /// <summary>The user IDs of the users with the Administration right, keyed by user ID.</summary>
        public _Collection GetAdminUsers()
        {
            _Collection oAdmins = new CollectionClass();
            foreach (UserInfo oUser in GetUsersColl().Values)
            {
                if (!oUser.IsAdminUser())
                    continue;
                object oItem = oUser.UserID, oKey = oUser.UserID, oNone = null, oNone2 = null;
                oAdmins.Add(ref oItem, ref oKey, ref oNone, ref oNone2);
            }
            return oAdmins;
        }

        // ---- Transactions ----

        /// <summary>Starts a transaction on the admin database (one at a time); returns 0 when it started.</summary>
        public int BeginTrans() { m_oDb.BeginTrans(); return 0; }
        public int BeginTransactionWithoutRetries() { m_oDb.BeginTrans(); return 0; }
        public void CommitTrans() { m_oDb.CommitTrans(); }
        public void RollBackTrans() { m_oDb.RollBackTrans(); }

        public void Dispose()
        {
            if (m_oDb != null)
                m_oDb.Dispose();
            m_oDb = null;
        }

        // ---- Helpers ----

        private bool GetSetting(string strName)
        {
            return Bool(m_oDb.Value("SELECT Value FROM ProfileSetting WHERE Name = @n", "@n", strName));
        }

        private void SetSetting(string strName, bool bValue)
        {
            m_oDb.Exec("INSERT OR REPLACE INTO ProfileSetting (Name, Value) VALUES (@n, @v)", "@n", strName, "@v", bValue ? 1 : 0);
        }

        private void DeleteOrphans()
        {
            m_oDb.Exec("DELETE FROM ProfileMember WHERE GroupKey NOT IN (SELECT ProfileKey FROM Profile) OR UserKey NOT IN (SELECT ProfileKey FROM Profile)");
            m_oDb.Exec("DELETE FROM ProfileRights WHERE ProfileKey NOT IN (SELECT ProfileKey FROM Profile)");
            m_oDb.Exec("DELETE FROM ProfileDefaultGroup WHERE GroupKey NOT IN (SELECT ProfileKey FROM Profile)");
        }

        private UserInfoColl Users(string strWhere, params object[] oArgs)
        {
            UserInfoColl oColl = new UserInfoColl();
            foreach (object[] r in m_oDb.Rows("SELECT " + cm_strProfileCols + " FROM Profile WHERE " + strWhere, Fields, oArgs))
            {
                UserInfo o = oColl.Add((int)r[0], (string)r[1], (string)r[2], r[3] as string, r[4] as string, Bool(r[5]), Bool(r[6]), (int)r[7], r[8] as string);
                o.Connected = Bool(r[9]);
                o.IsTemp = Bool(r[10]);
                o.Domain = Domain(o.DomainID);
                o.m_bAdmin = DoesProfileHaveRight(o.PrimaryKey, kModuleTable, kAdministration);
            }
            return oColl;
        }

        private GroupInfoColl Groups(string strWhere, params object[] oArgs)
        {
            GroupInfoColl oColl = new GroupInfoColl();
            foreach (object[] r in m_oDb.Rows("SELECT " + cm_strProfileCols + " FROM Profile WHERE " + strWhere, Fields, oArgs))
            {
                GroupInfo o = oColl.Add((int)r[0], (string)r[2], r[3] as string, Bool(r[5]), Bool(r[6]), (int)r[7], r[8] as string);
                o.Connected = Bool(r[9]);
                o.m_nSpecial = (int)r[11];
                o.Domain = Domain(o.DomainID);
            }
            return oColl;
        }

        private RightItemColl RightItems(string strSql, int lProfileKey, int lTbType)
        {
            RightItemColl oColl = new RightItemColl();
            oColl.AddRange(m_oDb.Rows(strSql, rs => new RightItem { RightID = rs.get_FieldValueString(0), Name = rs.get_FieldValueString(1), Description = rs.get_FieldValue(2) as string, Deleted = Bool(rs.get_FieldValue(3)) },
                "@k", lProfileKey, "@t", lTbType));
            return oColl;
        }

        private DomainInfo Domain(int lDomainID)
        {
            return First(m_oDb.Rows("SELECT Name, SID, IsLocal FROM ProfileDomain WHERE DomainID = @d",
                rs => new DomainInfo { DomainID = lDomainID, Name = rs.get_FieldValueString(0), SID = rs.get_FieldValue(1) as string, IsLocal = Bool(rs.get_FieldValue(2)), Connected = Bool(rs.get_FieldValue(2)) },
                "@d", lDomainID));
        }

        private static T First<T>(IList<T> oList) where T : class
        {
            return oList.Count == 0 ? null : oList[0];
        }

        private static T First<T>(SortedList<string, T> oColl) where T : class
        {
            return First(oColl.Values);
        }

        private static object[] Fields(Galtarix.IKdoLib.KdoRecordset rs)
        {
            object[] r = new object[12];
            for (int i = 0; i < r.Length; i++)
                r[i] = rs.get_FieldValue(i);
            return r;
        }

        private static bool Bool(object o)
        {
            return o != null && !(o is DBNull) && Convert.ToInt64(o) != 0;
        }

        /// <summary>"salt:hash" of the password; no password (null) stays null and matches only an empty one.</summary>
        private static string HashPassword(string sPwd)
        {
            return sPwd == null ? null : Hash(Guid.NewGuid().ToString("N").Substring(0, 16), sPwd);
        }

        private static string Hash(string strSalt, string sPwd)
        {
            using (SHA256 oSha = SHA256.Create())
                return strSalt + ":" + BitConverter.ToString(oSha.ComputeHash(Encoding.UTF8.GetBytes(strSalt + sPwd))).Replace("-", "");
        }

        private static bool PasswordMatches(string sPwd, string strStored)
        {
            if (string.IsNullOrEmpty(strStored))
                return string.IsNullOrEmpty(sPwd);
            int i = strStored.IndexOf(':');
            return i > 0 && Hash(strStored.Substring(0, i), sPwd ?? "") == strStored;
        }
    }
}
