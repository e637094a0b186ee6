/*
 * Has the same five names and values 1 to 5 as StationLogEventType, without a Guid.
 */
namespace Galtarix.Notifier.Interop
{
	public enum __MIDL___MIDL_itf_Notifier_0000_0004
	{
		SL_INFO = 1,
		SL_WARNING,
		SL_ERROR,
		SL_DIAGNOSTIC,
		SL_RESULT
	}
}
