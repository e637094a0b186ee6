using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Summary description for ACIRemoteInfo.
	/// </summary>
	[Serializable]
	[Guid("BBC160B4-EFB0-4752-86CB-EF3F9C64E8F6"),ClassInterface(ClassInterfaceType.None)]
	public class ACIRemoteInfo : IACIRemoteInfo
	// PUBLIC: version
	{
		// Members
		private string m_strSiteName;
		/// <summary>
		/// SiteGuid is exposed to callers as a Guid and, through SiteGuidString, as the "B" format
		/// text with braces, for example "{xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx}".
		/// </summary>
		private Guid m_oSiteGuid;
		private Int32 m_nSiteID;
		private string m_strStationID;
		private string m_strACVersion;
		private Int32 m_nBatchSchemaVersion;
		private Int32 m_nBatchCatSchemaVersion;
		/// <summary>
		/// CultureName may be empty, and callers should handle that case.
		/// </summary>
		private string m_strCultureName;
		

		/// <summary>
		///Initialize a new instance of the AC Remote Info class.
		///</summary>
		///<param name="strSiteName">Site name, up to 32 characters.</param>
		///<param name="oSiteGuid">Unique id assigned by AC to this site.</param>
		///<param name="nSiteID">Integer ID unique to this site.</param>
		///<param name="strStationID">The name of the station.</param>
		///<param name="strACVersion">The version of AC this station is running</param>
		///<param name="nBatchSchemaVersion">Indicates the scheme revision number</param>
		///<param name="nBatchCatSchemaVersion">Indicates the catalog scheme revision number</param>		
		///<param name="strCultureName">The culture name for the caller. Examples are 'en-US', 'fr-FR'</param>
		public ACIRemoteInfo(string strSiteName, Guid oSiteGuid, Int32 nSiteID , string strStationID, string strACVersion, 
							  Int32 nBatchSchemaVersion, Int32 nBatchCatSchemaVersion, string strCultureName)
		{
			// The values are stored exactly as passed; nothing is checked, so length limits and
			// empty or null strings are left to the caller.
			m_strSiteName = strSiteName;
			m_oSiteGuid = oSiteGuid;
			m_nSiteID = nSiteID;
			m_strStationID = strStationID;			
			m_strACVersion = strACVersion;
			m_nBatchSchemaVersion = nBatchSchemaVersion;
			m_nBatchCatSchemaVersion = nBatchCatSchemaVersion;
			m_strCultureName = strCultureName;
		}		

		#region IACIRemoteInfo Members

		///<summary>Site name for this site</summary>
		public string SiteName 
		{get {return m_strSiteName;}}

		/// <summary>
		/// AC site uuid guid
		/// </summary>
		[ComVisible(false)]
		public Guid SiteGuid 
		{get {return m_oSiteGuid;}}

		/// <summary>
		/// AC ID, NULL if not installed
		/// </summary>
		public Int32 SiteID 
		{get {return m_nSiteID;}}

		/// <summary>
		/// AC Station name.
		/// </summary>
		public string StationID 
		{get {return m_strStationID;}}

		/// <summary>
		/// ACIS Version resource string including version beta and build info
		/// </summary>
		public string ACVersion 
		{get {return m_strACVersion;}}

		/// <summary>
		/// Batch schema revision number
		/// </summary>
		public Int32 BatchSchemaVersion
		{get {return m_nBatchSchemaVersion;}}

		/// <summary>
		/// Batch Catalog schema revision number
		/// </summary>
		public Int32 BatchCatSchemaVersion
		{get {return m_nBatchCatSchemaVersion;}}
		
		/// <summary>
		/// The culture name. 
		/// This specifies the culture of the client that is accessing the server. (May be empty).
		/// </summary>
		public string CultureName
		{get {return m_strCultureName;}}

		/// <summary>
		/// Site GUID as string, using braces
		/// </summary>
		public string SiteGuidString
		{ get { return m_oSiteGuid.ToString("B"); } }

		#endregion
	}
}
