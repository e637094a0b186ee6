using System;
using System.IO;
using Galtarix.ACIS.KcnsCmdLineUtil;
using Galtarix.PFCapture;
using Galtarix.PrivateProfileData;
using Xunit;

namespace Galtarix.Tests.Profiles
{
    /// <summary>
    /// Logins and rights on users made in the admin database. One collection: the tests share the
    /// profile settings and the process-wide shared login.
    /// </summary>
    [Collection("Profiles")]
    public class ProfileTests : IDisposable
    {
        private readonly ProfileData m_oAdmin = new ProfileData();
        /// <summary>
        /// The user name is "t" plus the first 10 hex digits of a GUID, 11 characters in all.
        /// </summary>
        private readonly string m_strUser = "t" + Guid.NewGuid().ToString("N").Substring(0, 10);
        private readonly int m_nUser;

        public ProfileTests()
        {
            m_oAdmin.InitProfileData();
            // The primary key is kept for granting rights and for the delete in Dispose.
            m_nUser = m_oAdmin.AddUser(m_strUser, "pw", "Test user", "", false, 0, "", false).PrimaryKey;
        }

        public void Dispose()
        {
            m_oAdmin.DeleteUser(m_nUser);
            m_oAdmin.Dispose();
        }

        [Fact]
        public void CmdLineUtilValidateUserNeedsPasswordAndBatchClassViewRight()
        {
            // A correct password alone is refused; once the user has a right on a batch class it
            // passes, while a wrong password or an unknown name still fails.
            Assert.False(Utility.ValidateUser(m_strUser, "pw"));
            m_oAdmin.AddProfileRight(m_nUser, (int)TableType.ttBatchClass, "1");
            Assert.True(Utility.ValidateUser(m_strUser, "pw"));
            Assert.False(Utility.ValidateUser(m_strUser, "wrong"));
            Assert.False(Utility.ValidateUser(m_strUser + "x", "pw"));
        }

        [Fact]
        public void CmdLineUtilPassesAnyoneWhenProfilesAreOff()
        {
            // Restoring in finally keeps a failure here from leaving profiles off for the other
            // tests; the last assertion shows they are back on.
            m_oAdmin.EnableUserProfiles = false;
            try
            {
                Assert.True(Utility.ValidateUser("nobody", "x"));
            }
            finally
            {
                m_oAdmin.EnableUserProfiles = true;
            }
            Assert.False(Utility.ValidateUser("nobody", "x"));
        }

        [Fact]
        public void FacadeRightsComeFromGroupsEveryoneAndAdministration()
        {
            Galtarix.PrivateProfileDataCom.ProfileData oProfile = new Galtarix.PrivateProfileDataCom.ProfileData();
            oProfile.InitProfileData();
            int nGroup = (int)oProfile.AddGroup("g" + m_strUser, "", false, 0, "").ProfilePrimaryKey;
            try
            {
                // The password check is case-sensitive, so "PW" is refused.
                Assert.False(oProfile.ValidateUser(m_strUser, "PW"));
                Assert.True(oProfile.ValidateUser(m_strUser, "pw"));
                // HasRight is asked for the user this facade has just validated; without any
                // group, that user has no such right.
                Assert.False(oProfile.HasRight(3, "2"));

                oProfile.AddUserGroupRelationship(m_nUser, nGroup);
                oProfile.AddProfileRight(nGroup, 3, "2");
                Assert.True(oProfile.HasRight(3, "2"));
                Assert.Equal(1, oProfile.GetAssignedGroupsColl(3, "2").Count);
                Assert.False(oProfile.NoUsersAssignedToItem(3, "2"));
                // Removing the user from the group takes the right away, and the item is then left
                // with no users assigned.
                oProfile.RemoveUserGroupRelationship(m_nUser, nGroup);
                Assert.False(oProfile.HasRight(3, "2"));
                Assert.True(oProfile.NoUsersAssignedToItem(3, "2"));

                // This right makes the user an administrator, who is expected to have the item's
                // right without any group.
                oProfile.AddProfileRight(m_nUser, 1, "1");
                Assert.True(oProfile.HasRight(3, "2"));
                Assert.True(oProfile.GetUserInfo(m_nUser).IsAdminUser());

                // After Logout, the facade no longer answers for the user.
                oProfile.Logout();
                Assert.False(oProfile.HasRight(3, "2"));
            }
            finally
            {
                oProfile.DeleteGroup(nGroup);
                oProfile.Dispose();
            }
        }

        [Fact]
        public void FacadeRefusesAGroupNameOrUserIDTakenInAnyCaseAndAnEmptyUserID()
        {
            Galtarix.PrivateProfileDataCom.ProfileData oProfile = new Galtarix.PrivateProfileDataCom.ProfileData();
            oProfile.InitProfileData();
            int nGroup = (int)oProfile.AddGroup("g" + m_strUser, "", false, 0, "").ProfilePrimaryKey;
            try
            {
                // Group names and user ids clash regardless of case, so "G" and an upper-cased id
                // are refused like exact duplicates; an empty id is refused too.
                Assert.Throws<ArgumentException>(() => oProfile.AddGroup("G" + m_strUser, "", false, 0, ""));
                Assert.Throws<ArgumentException>(() => oProfile.AddUser(m_strUser.ToUpperInvariant(), "pw", "Same", "", false, 0, "", false));
                Assert.Throws<ArgumentException>(() => oProfile.AddUser("", "pw", "Nobody", "", false, 0, "", false));
                Assert.True(oProfile.GetGroupsColl().Count >= 3);
            }
            finally
            {
                oProfile.DeleteGroup(nGroup);
                oProfile.Dispose();
            }
        }

        [Fact]
        public void FacadeGivesNewItemsToTheDefaultGroup()
        {
            Galtarix.PrivateProfileDataCom.ProfileData oProfile = new Galtarix.PrivateProfileDataCom.ProfileData();
            oProfile.InitProfileData();
            // The default group for this type is Everyone. Its right on the item is removed first,
            // so the test starts from no right, and the finally removes it again.
            int nDefault = oProfile.GetDefaultGroupID(2);
            Assert.Equal("Everyone", oProfile.GetDefaultGroup(2));
            oProfile.RemoveProfileRight(nDefault, 2, "New batch class");
            try
            {
                Assert.True(oProfile.ValidateUser(m_strUser, "pw"));
                Assert.False(oProfile.HasRight(2, "New batch class"));
                // Linking the new item to the default group gives the validated user the right
                // through Everyone.
                oProfile.LinkToDefaultGroupForNewItem(2, "New batch class");
                Assert.True(oProfile.HasRight(2, "New batch class"));
            }
            finally
            {
                oProfile.RemoveProfileRight(nDefault, 2, "New batch class");
                oProfile.Dispose();
            }
        }

        [Fact]
        public void FacadeChangesPasswordOnlyWithTheOldOne()
        {
            Galtarix.PrivateProfileDataCom.ProfileData oProfile = new Galtarix.PrivateProfileDataCom.ProfileData();
            oProfile.InitProfileData();
            // With a wrong old password, nothing changes; with the right one, only the new
            // password works afterwards.
            Assert.False(oProfile.ChangePassword(m_strUser, "bad", "new"));
            Assert.True(oProfile.ChangePassword(m_strUser, "pw", "new"));
            Assert.False(oProfile.ValidateUser(m_strUser, "pw"));
            Assert.True(oProfile.ValidateUser(m_strUser, "new"));
            oProfile.Dispose();
        }

        [Fact]
        public void GlobalLogsOutWhenTheLastReferenceGoes()
        {
            Assert.False(c.Global.IsLoggedInIncrementReferenceCount());
            Assert.True(c.Global.GetSharedProfile().ValidateUser(m_strUser, "pw"));
            // Two decrements follow the one call that returned true, and the test expects the
            // login to last until the second of them.
            Assert.True(c.Global.IsLoggedInIncrementReferenceCount());
            c.Global.DecrementReferenceCount();
            Assert.True(c.Global.IsLoggedIn());
            c.Global.DecrementReferenceCount();
            Assert.False(c.Global.IsLoggedIn());
        }

        [Fact]
        public void CmdLineUtilFindsSwitchesAndTheirValues()
        {
            // "/p" is last with no value after it, so asking for its value fails.
            string[] args = { "/u", "jane", "/silent", "/p" };
            string strValue = "";
            Assert.True(Utility.FindCmdLineParameter(args, "^/u$", ref strValue));
            Assert.Equal("jane", strValue);
            // "^/SILENT$" matches "/silent", so the switch patterns are expected to match
            // regardless of case.
            Assert.True(Utility.FindCmdLineParameter(args, "^/SILENT$"));
            Assert.False(Utility.FindCmdLineParameter(args, "^/x$"));
            strValue = "";
            Assert.False(Utility.FindCmdLineParameter(args, "^/p$", ref strValue));
        }

        [Fact]
        public void CmdLineUtilPrintsCopyright()
        {
            TextWriter oOut = Console.Out;
            StringWriter oWriter = new StringWriter();
            // Console output is captured into a StringWriter and restored in finally, so other
            // tests keep the real console.
            Console.SetOut(oWriter);
            try
            {
                Utility.DisplayCopyrightInfo(typeof(Utility).Module);
            }
            finally
            {
                Console.SetOut(oOut);
            }
            // The banner is expected to name the module and the product.
            Assert.Contains("Galtarix.ACIS.KcnsCmdLineUtil.dll - Galtarix Capture", oWriter.ToString());
            Assert.Contains("Copyright (c) Galtarix", oWriter.ToString());
        }
    }
}
