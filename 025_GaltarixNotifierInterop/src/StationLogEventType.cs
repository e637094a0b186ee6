/*
 * Station log event kinds valued 1 to 5, from SL_INFO up to SL_RESULT.
 */
namespace Galtarix.Notifier.Interop
{
	using System;
	using System.Runtime.InteropServices;
	[Guid("4A479549-69E7-4DEC-AF83-94C1EC6129C5")]
	public enum StationLogEventType
	{
		SL_INFO = 1,
		SL_WARNING,
		SL_ERROR,
		SL_DIAGNOSTIC,
		SL_RESULT
	}
}
