using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Enumeration for operations of an ACIS client. 
	/// </summary>
	[Guid("44802E77-1344-3583-8D3F-626B712ECE41")]
	public enum ACIClientOperationsEnum : int
	// PUBLIC: common
	{
		/// <summary>v5 operation GetFile</summary>
		GetFile				= 100,
		/// <summary>v5 operation GetAdminData</summary>						
		GetAdminData		= 101,
		/// <summary>v5 operation GetTIDStatus</summary>
		GetTIDStatus		= 102,
		/// <summary>v5 operation Action</summary>
		Action				= 103,
		/// <summary>v5 operation UseVolumeActivations</summary>
		UseVolumeActivations= 104,
		/// <summary>v5 operation GetFeatureActivation</summary>
		GetFeatureActivation= 105,
		/// <summary>v6 operation ChangeUser</summary>
		ChangeUser		= 106,
		/// <summary>v6 operation GetCentralSiteInfo</summary>
		GetCentralSiteInfo = 107,


		/// <summary>
		/// v5 operation GetNewTIDV4. Renamed from v4 operation GetNewTID to reflect obsolete status
		/// </summary>
		GetNewTIDV5			= 501,
		/// <summary>v5 operation GetTIDStatusV4. Renamed from v4 operation GetTIDStatus to reflect obsolete status</summary>
		GetTIDStatusV5		= 502,
		/// <summary>v5 operation ActionV4. Renamed from v4 operation Action to reflect obsolete status</summary>
		ActionV5			= 503,

		/// <summary>v7 operation Lookup</summary>
		Lookup				= 701,

		/// <summary>
		/// v7 operation GetBatchesToDownload. Called by the ACIS client on a satellite to get the list of assimilated batches on
		/// the central site that it needs to download
		/// </summary>
		GetBatchesToDownload = 702,

        /// <summary>
        /// v7 operation GetBatchProperties. Called by the ACIS client on a satellite to get a specific batches properties
        /// </summary>
        GetBatchProperties = 703,

		/// <summary>
		/// v7 operation UpdateBatchDownloadStatus. Called by the ACIS client on a satellite to update the central site
		/// that a batch download has changed state. IE, on the central site, if the record for a batch download was in state 
		/// InProgress and now on the satellite, the downlaod has started, it calls over to update the state to DownloadStarted.
		/// </summary>
		UpdateBatchDownloadStatus = 704,

		/// <summary>
		/// v7 operation NotifyBatchRemotelyDeleted
		/// </summary>
		NotifyBatchRemotelyDeleted = 705,

        /// <summary>
        /// v7 operation GetFileFromPath. Called by the ACIS client to obtain a file stored on a path that is not cache dependent.
        /// </summary>
        GetFileFromPath = 706,


        /// <summary>v8 operation HasPublishedBatchDef</summary>
		HasPublishedBatchDef = 801,

        /// <summary>
        /// v8 operation GetScanProfileFiles
        /// </summary>
		GetScanProfileFiles = 802,

        /// <summary>
        /// v8b operation GetFilePart
        /// </summary>
		GetFilePart = 803,

        /// <summary>v9 operation HasPublishedBatchDef2</summary>
		HasPublishedBatchDef2 = 804,


        /// <summary>
        /// v9.SP2.FP3 operation UpdateLastDownloadComplete
        /// </summary>
		UpdateLastDownloadComplete = 805,

		// The same operations under the names the ACIS remote client (Galtarix.ACIS.Remote) uses.
		GET_FILE = GetFile, GET_ADMIN_DATA = GetAdminData, GET_TID_STATUS = GetTIDStatus, ACTION = Action,
		CONVERT_OFFLINE_ACTIVATION = UseVolumeActivations, GET_FEATURE_ACTIVATION = GetFeatureActivation,
		CHANGE_USER = ChangeUser, GET_CENTRAL_SITE_INFO = GetCentralSiteInfo,
		GET_NEW_TID = GetNewTIDV5, GET_TID_STATUS2 = GetTIDStatusV5, ACTION2 = ActionV5,
		LOOKUP = Lookup, GET_BATCHES_TO_DOWNLOAD = GetBatchesToDownload, GET_BATCH_PROPERTIES = GetBatchProperties,
		UPDATE_BATCH_DOWNLOAD_STATUS = UpdateBatchDownloadStatus, NOTIFY_BATCH_REMOTELY_DELETED = NotifyBatchRemotelyDeleted,
		GET_FILE_FROM_PATH = GetFileFromPath, HAS_PUBLISHED_BATCH_DEF = HasPublishedBatchDef,
		GET_SCAN_PROFILE_FILES = GetScanProfileFiles, GET_FILE_PART = GetFilePart,
		HAS_PUBLISHED_BATCH_DEF2 = HasPublishedBatchDef2, UPDATE_LAST_DWLD_COMPLETE = UpdateLastDownloadComplete
	};
}
