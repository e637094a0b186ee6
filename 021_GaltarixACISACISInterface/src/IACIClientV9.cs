using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	///<summary>
	///Ascent Capture Interface Server Client interface for AC Version 9 messages.
	///</summary>
	[ComVisible(false)]
    public interface IACIClientV9 {
		/// <summary>
		/// Returns true/false for remote batch def having at least one listening tracking rule. Checks the same batch def/site
		/// as another global listener.
		/// </summary>
		/// <param name="oInfo">Remote info class with site,user, and version info for request objects.</param>
		/// <param name="strBatchDefGUID">GUID of batch def to look up.</param>
		/// <returns>True if batch def has one or more tracking listeners defined for the same site/batch def pair.</returns>
		bool HasPublishedBatchDef2(IACIRemoteInfo oInfo, string strBatchDefGUID);
	}
}
