/*
 * Has the same four names and values 1 to 4 as CaptureWorkflowStatus, without a Guid.
 */
namespace Galtarix.Notifier.Interop
{
	public enum __MIDL___MIDL_itf_Notifier_0000_0002
	{
		WS_ACTIVE = 1,
		WS_CAPPED,
		WS_STOPPED,
		WS_LOCKED
	}
}
