using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Enumeration for Indicating where on the remote site to do processing
	/// </summary>
	[Guid("E26D1D5F-540C-4faf-8C74-9E2425FB553F")]
	public enum ACIProcessLocationEnum : int
	// PUBLIC: version
	{
		/// <summary>
		/// Perform processing on the site batch was created: BatchInsert, ImportModuleLaunchStats, ImportTracking
		/// Replicate tracking information.
		/// </summary>
		OriginalSite			= 0,
		/// <summary>
		/// Perform processing on the central (this) site: CatalogUpdate
		/// </summary>
		CentralSite				= 1,
		/// <summary>
		/// Perform processing on the specified site: BatchLicense
		/// </summary>
		SpecifiedSite			= 2,

		// The names the administration dialogs (001) use: module routing (batch creation site,
		// central site, a site chosen by the user) and rescan location (batch creation site,
		// central site, the site where the error was found).
		ACIProcessLocationRAC = OriginalSite,
		ACI_PROCESS_LOCATION_BATCH_CREATION_SITE = OriginalSite,
		ACIS_PROCESS_LOCATION_ORIGINATING_SITE = OriginalSite,
		ACIS_LOCATION_EXPORT = OriginalSite,
		ACIProcessLocationECM = CentralSite,
		ACI_PROCESS_LOCATION_CENTRAL_SITE = CentralSite,
		ACIS_PROCESS_LOCATION_CENTRAL_SITE = CentralSite,
		ACIS_LOCATION_CENTRAL = CentralSite,
		ACIProcessLocationUser = SpecifiedSite,
		ACI_PROCESS_LOCATION_ERROR_SITE = SpecifiedSite,
		ACIS_PROCESS_LOCATION_ERROR_SITE = SpecifiedSite,
		ACIS_LOCATION_ERROR = SpecifiedSite
	}
}
