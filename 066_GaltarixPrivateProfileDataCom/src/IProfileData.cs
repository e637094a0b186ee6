/*
 * Declares the main dual COM interface for profile data, spanning login state, transactions,
 * rights checks, user and group membership, default groups and linked profiles. Most lookups hand
 * back the collection and item interfaces declared alongside it. Every member is part of the COM
 * contract, so adding, removing or reordering members breaks clients compiled against this Guid.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
	[ComVisible(true)]
	[Guid("7C7C1F0E-AAD1-4D51-B0CC-DD11B0303CD0")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IProfileData
	{
		// Properties
		string AscentPath { get; set; }

		// Methods
		void InitProfileData();

		bool ChangePassword(string sUserID, string sOldPwd, string sNewPwd);

		/// <summary>
		/// Both begin methods return an int whose meaning rests with the implementation.
		/// </summary>
		int BeginTrans();

		int BeginTransactionWithoutRetries();

		void CommitTrans();

		void RollBackTrans();

		// Properties
		bool IsCurrentlyLoggedin { get; }

		/// <summary>
		/// These read-only object properties cross COM as VARIANTs, so callers must not assume a
		/// string or number type.
		/// </summary>
		object UserName { get; }

		object UserID { get; }

		object UserDescription { get; }

		object UserProfileID { get; }

		void Logout();

		void Load(string userName, string userDescription, int userProfileId, string userId);

		string GetAdminID();

		/// <summary>
		/// Returns the VBA Collection interop type rather than a typed collection, so callers work
		/// with untyped items.
		/// </summary>
		Galtarix.VBA.Interop._Collection GetAdminUsers();

		bool ValidateUser(string sUserID, string sPwd);

		bool HasRight(int lTableType, string strRightID);

		bool DoesProfileHaveRight(int lProfKey, int lTableType, string strRightID);

		bool NoUsersAssignedToItem(int lTableType, string strItemID);

		bool NoUsersWithTwoRights(int lTbType1, string strItemID1,
																int lTbType2, string strItemID2);

		void LinkToDefaultGroupForNewItem(int lTableType, string strRightID);

		IUserInfoColl GetAssignedUsersColl(int lTbType, string strRightID);

		IUserInfoColl GetAvailableUsersColl(int lTbType, string strRightID);

		IGroupInfoColl GetAssignedGroupsColl(int lTbType, string strRightID);

		IGroupInfoColl GetAvailableGroupsColl(int lTbType, string strRightID);

		void AddProfileRight(int lProfKey, int lTbType, string strRightID);

		void RemoveProfileRight(int sProfKey, int lTbType, string strRightID);

		// Properties
		bool EnableUserProfiles { get; set; }

		IUserInfoColl GetUsersColl();

		IGroupInfoColl GetGroupsColl();

		IGroupInfoColl GetMemberGroupsColl(int lProfileKey);

		IUserInfoColl GetMemberUsersColl(int lProfileKey);

		IGroupInfoColl GetNonMemberGroupsColl(int lProfileKey);

		IUserInfoColl GetNonMemberUsersColl(int lProfileKey);

		// Methods
		string GetDefaultGroup(int lTbType);

		int GetDefaultGroupID(int lTbType);

		/// <summary>
		/// The ref parameters marshal by reference, so the implementation may write a value back to
		/// the caller.
		/// </summary>
		void SetDefaultGroup(int lTbType, ref string sName);

		void SetDefaultGroupID(int lTbType, ref int lGroupPrimaryKey);

		IUserInfo AddUser(string strUserID, string sPwd,
												string sName, string sDesc,
												bool bLinked, int lDomainID,
												string strSID, bool bTemp);

		void LinkUser(ref IUserInfo oUser);

		void LinkUserFromADsPath(ref string oADsPAth);

		IGroupInfo AddGroup(string sName, string sDesc,
													bool bLinked, int lDomainID, string strSID);

		void LinkGroup(ref IGroupInfo oGroup);

		void LinkGroupFromADsPath(ref string oADsPAth);

		void DeleteUser(int lKey);

		void DeleteGroup(int lKey);

		object UpdateUser(int lProfKey, string strUserID, string sPwd,
												string sName, string sDesc);

		object UpdateGroup(int lProfKey, string sName, string sDesc);

		IRightItemColl GetAssignedRightItemsColl(int lProfileKey, int lTbType);

		IRightItemColl GetAvailableRightItemsColl(int lProfileKey, int lTbType);

		/// <summary>
		/// Takes object parameters, so COM callers may pass any VARIANT, while
		/// RemoveUserGroupRelationship requires int keys.
		/// </summary>
		void AddUserGroupRelationship(object lUser, object lGroup);

		void RemoveUserGroupRelationship(int lUser, int lGroup);

		IUserInfo GetUserInfo(int lKey);

		IGroupInfo GetGroupInfo(int lKey);

		IUserInfo GetUserInfoByID(string strUserID);

		void InitUserProfilesSetup();

		void InitLinkedUnlinkedUsersGroups();

		void InitLinkedUnlinkedUsers();

		void InitLinkedUnlinkedGroups();

		/// <summary>
		/// The collection is passed by ref, so the implementation can hand the caller a different
		/// collection instance.
		/// </summary>
		bool UpdateLinkedUsers(ref IUserInfoColl oDeletedUsers);

		bool UpdateLinkedGroups(ref IGroupInfoColl oDeletedGroups);

		void DeleteAllLinkedProfiles();

		bool IsEnterpriseLicenseEnabled();

		IGroupInfoColl GetLinkedGroupColl(ref IDomainInfo oDomain);

		IUserInfoColl GetLinkedUsersColl();

		IUserInfoColl GetUnlinkedUsersColl();

		IGroupInfoColl GetLinkedGroupsColl();

		IGroupInfoColl GetUnlinkedGroupsColl();

		bool EnableSingleSignOn { get; set; }

		bool IsLocalLogin { get; }

		/// <summary>
		/// This interface does not extend IDisposable, so a C# using block on an IProfileData
		/// variable will not compile and Dispose must be called explicitly.
		/// </summary>
		void Dispose();
	}
}
