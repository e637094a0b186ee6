/*
 * Declares a dual COM interface for setting up profile data, covering right table types, rights,
 * admin and everyone rights, and profiles.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
	[ComVisible(true)]
	[Guid("8BDA02E8-4A62-4775-A9D7-3C4CFE774646")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IProfilesInit
	{
		void InitProfileData();

		/// <summary>
		/// Every parameter is ref, so each value crosses COM by reference and changes made by the
		/// implementation are visible to the caller.
		/// </summary>
		void InitRightTableTypes(ref int lTableType, ref string sName,
														 ref string sPrimaryCol, ref string sNameCol,
														 ref string sDescCol, ref string sDeletedCol);

		bool HadInitialized();

		void InitRightsTable(ref int lRightID, ref string sName,
												 ref string sDesc);

		void InitAdminRights(ref int lTableType);

		void InitEveryOneRights(ref int lTableType);

		void DefaultEveryOneGroupToTable(ref int lTableType);

		void InitProfiles();
	}
}
