/*
 * Workflow states valued 1 to 4, from WS_ACTIVE up to WS_LOCKED.
 */
namespace Galtarix.Notifier.Interop
{
	using System;
	using System.Runtime.InteropServices;
	[Guid("747A0D7F-E1A9-40E6-9B98-5BE072EAA9DF")]
	public enum CaptureWorkflowStatus
	{
		WS_ACTIVE = 1,
		WS_CAPPED,
		WS_STOPPED,
		WS_LOCKED
	}
}
