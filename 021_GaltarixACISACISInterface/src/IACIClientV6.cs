using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	///<summary>
	///Ascent Capture Interface Server Client interface for AC Version 6 messages.
	///</summary>
	[ComVisible(false)]
    public interface IACIClientV6 {///<summary>
								///Obtain a file from the remote server.
								///</summary>
								///<returns>The binary file contents.</returns>
								///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>
								///<param name="strRelativeFile">The remote base relative file to access.</param>
								///<param name="oModified">A date time that represents the date file the client already has. If the remote file has not been modified after 
								/// 			this time and not been moved, an exception will be thrown (simplifying network traffic minimization).</param>
								IACIFile GetFile(IACIRemoteInfo oInfo, string strRelativeFile, DateTime oModified);

								///<summary>
								///Obtain a set of administrative data from the remote server.
								///</summary>
								///<returns>A collection of database stored administrative data.</returns>
								///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>
								///<param name="nACISAdminRevision">Database revision to be queried to communicate version changes.</param>
								///<param name="dtmCurrentUTC">The local site's current time that the central site can update its
								/// the RemoteSite table's this site entry with. This is just an informational field, and 
								/// can be ignored if it does not get sent (dtmCurrentUTC.Ticks == DateTime.MinValue.Ticks)</param>
								IACIProperties GetAdminData(IACIRemoteInfo oInfo, 
									Int32 nACISAdminRevision, DateTime dtmCurrentUTC);

							  ///<summary>
							  ///Uses the TID provided to request the current status of that TID's request.
							  ///</summary>
							  ///<returns>The request status.</returns>
							  ///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>      
							  ///<param name="oTid">The TID to request status on.</param>      
							  ACITransferStatusEnum GetTIDStatus(IACIRemoteInfo oInfo, Guid oTid);

							  ///<summary>
							  ///Requests an action on the remote server.
							  ///</summary>
							  ///<returns>PUBLIC</returns>
							  ///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>      
								/// <param name="dtmCurrentUTC">The local site's current time that the central site can update its
								/// the RemoteSite table's this site entry with. This is just an informational field, and 
								/// can be ignored if it does not get sent (dtmCurrentUTC.Ticks == DateTime.MinValue.Ticks)</param>
							  ///<param name="eAction">Specifies the action to perform.</param>
							  ///<param name="oTid">Identifies this request for status on a subsequent call.</param>
							  ///<param name="nPriority">Sets the GUI thread priority.</param>
							  ///<param name="bInteractive">Informs the remote server if dlg boxes are to be displayed.</param>
							  ///<param name="nFileCache">Set to a valid file cache to store files to be processed. If this is <0, 
							  ///         then AC will ask for files from the client in the client mode specified in the strClientInfo.</param>
							  /// <param name="oBatchRec">ACIBatchRecord containing the information about the batch being replicated.
							  /// This parameter is only used when eAction == ACIActionEnum.BatchInsert. Set to null when this param is not to be used.</param>
							  ACITransferStatusEnum Action(IACIRemoteInfo oInfo, DateTime dtmCurrentUTC, ACIActionEnum eAction, Guid oTid, 
								  int nPriority, bool bInteractive, int nFileCache, IACIBatchRecord oBatchRec);


							  ///<summary>
							  ///Converts an old activation key to a new activation key using the volume code. This feature
							  ///is used by satellite sites being activated after successfully activating the central site.
							  ///</summary>
							  ///<returns>A partial feature activation for the client computer, if successful.</returns>
							  ///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>      
							  ///<param name="strOldActivation">The previous activation for the site.</param>
							  ///<param name="strNewActivation">The new activation to be converted appropriately using the key.</param>
							  ///<param name="nChallenge">The 32-bit challenge number passed and returned from the converter object.</param>
							  string UseVolumeActivations(IACIRemoteInfo oInfo, string strOldActivation, string strNewActivation, ref int nChallenge);

							  ///<summary>
							  ///Obtain a new activation from the remote server using a challenging number and returning a new activation 
							  ///with that number encrypted.
							  ///</summary>
							  ///<returns>A partial feature activation for the client computer, if successful.</returns>
							  ///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>      
							  ///<param name="nChallenge">The 32-bit challenge number passed and returned from the converter object.</param>
							  string GetFeatureActivation(IACIRemoteInfo oInfo, ref int nChallenge);
							  
								///<summary>
								///Changes the current AC user status to act as the new user. This is intended to be used by an anonymous
								///user such as an indexing service. When the service is done, the user will be put back to anonymous.
								///When impersonating a fulluser, please do not use the profile server to set the users current profile, as it will change
								///the current profile on the line of sight (owner) user. Do update the users properties on the line of sight user, if
								///the indexer will be updating other fields this user owns.
								///When impersonating a line of sight user, set the users current profile (on the full user) then impersonate, update your
								///props, then impersonate the anonymous user to put it back to anon.
								///</summary>
								///<returns>True, if successful</returns>
								///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>      
								///<param name="strUserID">The user ID to change to.</param>      
								///<param name="strOldPwd">The user's previous password. The new user must own the previous user.</param>      
								///<param name="strNewPwd">The new password. This parameter is ignored and not recognized.</param>      
								bool ChangeUser(IACIRemoteInfo oInfo, string strUserID, string strOldPwd, string strNewPwd);
          
								///<summary>
								///Retrieves the site name and AC Info details about the central site in an assimilated environment.
								///</summary>
								///<returns>IACIRemoteInfo object filled with remote site's information.</returns>
								IACIRemoteInfo GetCentralSiteInfo();
      }
}
