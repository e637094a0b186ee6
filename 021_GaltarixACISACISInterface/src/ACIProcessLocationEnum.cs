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
		SpecifiedSite			= 2
	}
}
