using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	///<summary>
	///Ascent Capture Interface Server Client interface for AC Version 7 messages.
	///</summary>
	[ComVisible(false)]
    public interface IACIClientV7 {///<summary>
									///Performs a Lookup method on an ODBC back end with a custom lookup string.
									///</summary>
									///<returns>The returned string from the lookup request.</returns>
									///<param name="strCustomStorage">The custom string for ODBC lookups. This string contains a ODBC datasource 
									/// name and a SQL statement.</param>
									///<param name="strIndexValue">The index value string to use when forming the SELECT statement.</param>
									string Lookup(string strCustomStorage, string strIndexValue);

									/// <summary>
									/// Called by client to obtain a collection of batches and associated GUIDs that need to be downloaded to the
									/// satellite. The records in the collection are retrieved from a database table which contains the list of batches
									/// which probably need to be downloaded. The level to retrieve is controlled by the download manager admin dialog.
									/// It defaults to downloading batches from all batch classes. This list is updated by an ACIS Server thread (AC000ELEMENTS) which
									/// periodically scans the central sites on disk ADM.mdb for records inserted since the last scan. When one is found the Satellites
									/// list is updated. All other sites in the network are checked as well (in their ADM while their ADMCOPYSource indicates they contain
									/// this site's batch loadbalancing data. Duplicates in the table are removed between iterations.
									/// </summary>
									/// <param name="oInfo">The site info of the caller</param>
									/// <returns>An ACIProperties collection of the batches to download. These things are elements of ACIProperties objects.</returns>
									IACIProperties GetBatchesToDownload(IACIRemoteInfo oInfo);

									/// <summary>
									/// Called by client to obtain the batch properties of a batch.
                                    /// </summary>
									/// <param name="oInfo">The site info of the caller</param>
									/// <param name="strBatchGUID">The GUID of the batch.</param>
									/// <returns>An ACIProperties collection of the batch properties.</returns>
									IACIProperties GetBatchProperties(IACIRemoteInfo oInfo, string strBatchGUID, bool bWantSetupData);

									/// <summary>
									/// Called to update the download status of a batch in the Central Sites batch insert downloads table.
									/// This message allows the central site to keep track of all running downloads, and provides a locking mechanism
									/// so that two satellites do not start downloads from the central site at the same time.
									/// </summary>
									/// <param name="oInfo">The site info of the caller</param>
									/// <param name="strBatchGUID">The GUID of the batch.</param>
									/// <param name="eStatus">The new download state of the batch</param>
									void UpdateBatchDownloadStatus(IACIRemoteInfo oInfo, string strBatchGUID, InProgressStateEnum eStatus);

								///<summary>
								///Called when a batch is remotely deleted from the satellite cache by a replicator user. When looking a batch up on
								///a remote satellite to do a replication deletion, AC gets the batch data, selects it into the batch listview, then
								///calls ACBOCollectionV1::DeleteSelectedBatches(ulSessionHandle) if ACBOCollectionV1::IsAnyBatchSelected(ulSessionHandle) returns true.
								///All the batches selected by central sites when there is no GUI are the line is replicator processing, so there is no indication
								///to the satellite that user.asp to asp replication is causing the delete. This message is sent to the central site to let it update its
								///records of the batch on the satellite. It is not ALWAYS sent by the satellite marked for deletion, since the user should see the
								///batch disappear right after the deletion, for immediate feedback. ACIS then determines whether or not to tell the central site.
								///</summary>
								///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>
								///<param name="strBatchGUID">GUID of batch remotely deleted</param>
								void NotifyBatchRemotelyDeleted(IACIRemoteInfo oInfo, string strBatchGUID);

								///<summary>
								///Obtain a file from the remote server from a location specified in a path. This is used for non cached requests for files such
								///as the script files, images from the image store, images for backup, or any other file for which the desired result is the file
								///system copy on the remote server.
								///</summary>
								///<returns>The binary file contents.</returns>
								///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>
								///<param name="strPath">The remote path to the file source.</param>
								///<param name="strRelativeFilePath">The file name and relative path after strPath to use.</param>
								///<param name="dtModified">A date time that represents the date file the client already has. If the remote file has not been modified after 
								/// 			this time and not been moved, an exception will be thrown (simplifying network traffic minimization).</param>
								IACIFile GetFileFromPath(IACIRemoteInfo oInfo, string strPath, string strRelativeFilePath, DateTime dtModified);
     }
}
