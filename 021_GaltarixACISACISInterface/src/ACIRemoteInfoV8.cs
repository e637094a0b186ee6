using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Summary description for ACIRemoteInfoV8.
	/// </summary>
	[Serializable]
	[ClassInterface(ClassInterfaceType.None),Guid("9C01B3A6-7472-4f1d-B79F-6E3509499344")]
	public class ACIRemoteInfoV8 : ACIRemoteInfo
	{
		// Members
		private Guid m_oPrimarySiteGuid;
		

		/// <summary>
		///Initialize a new instance of the AC Remote Info V8 class.
		///</summary>
		///<param name="strSiteName">Site name, up to 32 characters.</param>
		///<param name="oSiteGuid">Unique id assigned by AC to this site.</param>
		///<param name="nSiteID">Integer ID unique to this site.</param>
		///<param name="strStationID">The name of the station.</param>
		///<param name="strACVersion">The version of AC this station is running</param>
		///<param name="nBatchSchemaVersion">Indicates the scheme revision number</param>
		///<param name="nBatchCatSchemaVersion">Indicates the catalog scheme revision number</param>		
		///<param name="strCultureName">The culture name for the caller. Examples are 'en-US', 'fr-FR'</param>		
		///<param name="oPrimaryCentralSiteGuid">The primary central site GUID</param>
		public ACIRemoteInfoV8(string strSiteName, Guid oSiteGuid, Int32 nSiteID , string strStationID, string strACVersion, 
							  Int32 nBatchSchemaVersion, Int32 nBatchCatSchemaVersion, string strCultureName, Guid oPrimaryCentralSiteGuid)
			: base(strSiteName, oSiteGuid, nSiteID, strStationID, strACVersion, nBatchSchemaVersion, nBatchCatSchemaVersion, strCultureName)
		{
			// The primary central site GUID is held apart from the inherited site GUID, and it is
			// serialized together with the base fields.
			m_oPrimarySiteGuid = oPrimaryCentralSiteGuid;
		}		

		/// <summary>
		/// The primary central site guid
		/// </summary>
		public Guid PrimarySiteGuid 
		{get {return m_oPrimarySiteGuid;}}
	}
}
