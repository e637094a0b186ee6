/*
 * Result codes from NE_SUCCESS = 1 to NE_QUERYFAILURE = 7, so a zero value matches no member.
 */
namespace Galtarix.Notifier.Interop
{
	using System;
	using System.Runtime.InteropServices;
	[Guid("477F3DFF-DF22-477D-9F73-CC3642A42CD8")]
	public enum CaptureNotifierStatus
	{
		NE_SUCCESS = 1,
		NE_UNEXPECTEDEXCEPTION,
		NE_HUBNOTSET,
		NE_INVALIDWORKFLOW,
		NE_HUBACCESSERROR,
		NE_INVALIDHUB,
		NE_QUERYFAILURE
	}
}
