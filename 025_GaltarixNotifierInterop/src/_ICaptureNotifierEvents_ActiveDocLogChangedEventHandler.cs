/*
 * A handler with no arguments, run by the sink helper when ActiveDocLogChanged arrives.
 */
namespace Galtarix.Notifier.Interop
{
	using System.Runtime.InteropServices;
	[ComVisible(false)]
	public delegate void _ICaptureNotifierEvents_ActiveDocLogChangedEventHandler();
}
