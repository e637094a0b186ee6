/*
 * Has the same five names and values 1 to 5 as CaptureDocStatus, without a Guid.
 */
namespace Galtarix.Notifier.Interop
{
	public enum __MIDL___MIDL_itf_Notifier_0000_0003
	{
		DS_PENDING = 1,
		DS_ACTIVE,
		DS_FINISHED,
		DS_FINISHEDHADERRORS,
		DS_HUNG
	}
}
