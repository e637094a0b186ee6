/*
 * A handler with no arguments, run by the sink helper when FinishedDocLogChanged arrives.
 */
namespace Galtarix.Notifier.Interop
{
	using System.Runtime.InteropServices;
	[ComVisible(false)]
	public delegate void _ICaptureNotifierEvents_FinishedDocLogChangedEventHandler();
}
