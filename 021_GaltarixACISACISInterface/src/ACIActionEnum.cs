using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Enumeration of Actions for ACIS to Perform on batches.
	/// </summary>
	[Guid("DA5F20A3-8358-35FD-8610-7864617DC7DF")]
	public enum ACIActionEnum : int
	// PUBLIC: common
	{
		/// <summary>
		/// Insert a batch onto the remote site
		/// </summary>
		BatchInsert			= 1,
		
		/// <summary>
		/// Create a Batch License on the remote site
		/// </summary>
		BatchLicense		= 2,

		/// <summary>
		/// Create a catalog file on the remote site
		/// </summary>
		CatalogUpdate		= 3,

		/// <summary>
		/// Import tracking information on the remote site
		/// </summary>
		ImportTracking		= 4,

		/// <summary>
		/// Perform cleanup on the remote site
		/// </summary>
		Cleanup				= 5,

		/// <summary>
		/// Import deleted batch tracking on the remote site
		/// </summary>
		ImportDeletedBatchStats = 6,

		/// <summary>
		/// Import modules launched tracking on the remote site
		/// </summary>
		ImportModuleLaunchStats = 7,

		/// <summary>
		/// Download a batch from central to local
		/// </summary>
		BatchDownload = 8,

		/// <summary>
		/// Notify central that a batch was removed in a satellite.
		/// </summary>
		RemotelyDeletedBatch = 9,

		/// <summary>
		/// Tell central that a new batch class was created on a satellite.
		/// </summary>
		BatchClassInsert = 10,

		/// <summary>
		/// Notify the remote site that something in the shared profile area has changed
		/// </summary>
		SharedProfileUpdate = 11,

		/// <summary>
		/// Upload a remote site's ACISLogs folder back to the central site.
		/// </summary>
		UploadRemoteLogs = 12
	}
}
