using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	///<summary>
	///Ascent Capture Interface Server Client interface for AC Version 8b messages.
	///</summary>
	[ComVisible(false)]
    public interface IACIClientV8b
    {
		///<summary>
		///Obtain a file part from the remote server.
		///</summary>
		///<returns>The binary file contents.</returns>
		///<param name="oInfo">Remote info class with site,user, and version info for request objects.</param>
		///<param name="strRelativeFile">The remote base relative file to access.</param>
		///<param name="oModified">A date time that represents the date file the client already has. If the remote file has not been modified after 
		/// 			this time and not been moved, an exception will be thrown (simplifying network traffic minimization).</param>
		///<param name="lStart">The offset into the file</param>
		IACIFilePart GetFilePart(IACIRemoteInfo oInfo, string strRelativeFile, DateTime oModified, long lStart);
    }
}
