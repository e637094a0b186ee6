using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Information about a remote site that is necessary for communications and logging. This interface is extended and used
	/// now for remote calls.
	/// </summary>
	[InterfaceType(ComInterfaceType.InterfaceIsDual),Guid("2842C176-FCF4-4198-AD53-DEB93B606073")]
	public interface IACIRemoteInfo
	// PUBLIC: version
	{
		///<summary>Site name for this site</summary>
      string SiteName { get; }

		/// <summary>
		/// AC site uuid guid
		/// </summary>
		[ComVisible(false)]
		Guid SiteGuid { get; }

		/// <summary>
		/// AC ID, NULL if not installed
		/// </summary>
		Int32 SiteID { get; }

		/// <summary>
		/// AC Station name.
		/// </summary>
		string StationID { get; }

		/// <summary>
		/// ACIS Version resource string including version beta and build info
		/// </summary>
		string ACVersion { get; }

		/// <summary>
		/// Batch schema revision number
		/// </summary>
		Int32 BatchSchemaVersion {get;}

		/// <summary>
		/// Batch Catalog schema revision number
		/// </summary>
		Int32 BatchCatSchemaVersion {get;}
		
		/// <summary>
		/// The CultureInfo.Name value - for the current client. This defaults to the US English Name.
		/// otherwise it contains the culture name such as "fr". It is primarily used for error propagation.
		/// </summary>
		string CultureName {get;}

		/// <summary>
		/// Site GUID as string, using braces
		/// </summary>
		string SiteGuidString {get;}
	}
}
