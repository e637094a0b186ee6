using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	///<summary>
	///Ascent Capture Interface Server Client interface for messages added in v9 sp2 fp3.
	///</summary>
	[ComVisible(false)]
	public interface IACIClientV9SP2FP3
	{
		/// <summary>
		/// This message is called when the download completes. It gives the central site a place to unregister
		/// the download session and reset the clean up timer for the download.
		/// </summary>
		/// <param name="oInfo">Remote info class with site,user, and version info for request objects.</param>
		void UpdateLastDownloadComplete(IACIRemoteInfo oInfo, string strStatus);
	}
}
