/*
 * Has the same seven names and values 1 to 7 as CaptureNotifierStatus, but no Guid attribute.
 */
namespace Galtarix.Notifier.Interop
{
	public enum __MIDL___MIDL_itf_Notifier_0000_0001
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
