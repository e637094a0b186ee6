/*
 * Declares a dual COM interface for a single right item whose four properties all cross COM as
 * VARIANTs.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
	[ComVisible(true)]
	[Guid("330DE283-7A3C-482B-BEEE-B62263CAFC7B")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IRightItem
	{
		object RightID { get; set; }

		object name { get; set; }

		object Description { get; set; }

		object Deleted { get; set; }
	}
}
