using System;
using System.Runtime.InteropServices;
using System.Runtime.Remoting.Messaging;

namespace Galtarix.ACIS.ACISInterface
{
	///<summary>
	///Ascent Capture Interface Server Client interface for AC Version 4 messages.
	///[!!!DEPRECATED!!!]
	///</summary>
	[ComVisible(false)]
    public interface IACIClientV5
	// PUBLIC: version
	{
      ///<summary>
      ///Obtain a TID from the remote system. This should be called first 
		///to obtain a TID for future action requests.
      ///</summary>
      ///<returns>A TID that will be used by all future request messages to the remote server.</returns>  
      ///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>
	  int GetNewTID(IACIRemoteInfo oInfo);


      ///<summary>
      ///Uses the TID provided to request the current status of that TID's request.
      ///</summary>
      ///<returns>The request status.</returns>
      ///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>      
      ///<param name="nTid">The TID to request status on.</param>      
      ACITransferStatusEnum GetTIDStatus(IACIRemoteInfo oInfo, int nTid);


      ///<summary>
      ///Requests an action on the remote server.
      ///</summary>
      ///<returns>PUBLIC</returns>
      ///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>      
      ///<param name="eAction">Specifies the action to perform.</param>
      ///<param name="nTid">Identifies this request for status on a subsequent call.</param>
      ///<param name="nPriority">Sets the GUI thread priority.</param>
      ///<param name="bInteractive">Informs the remote server if dlg boxes are to be displayed.</param>
      ///<param name="nFileCache">The number of the file cache that AC should use to store temporary files.</param>      
      ACITransferStatusEnum Action(IACIRemoteInfo oInfo, ACIActionEnum eAction, int nTid, 
							     int nPriority, bool bInteractive, int nFileCache);
	}
}
