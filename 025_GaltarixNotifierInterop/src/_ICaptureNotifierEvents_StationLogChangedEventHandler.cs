/*
 * A handler for StationLogChanged that receives the station name as a BStr string.
 */
namespace Galtarix.Notifier.Interop
{
	using System.Runtime.InteropServices;
	[ComVisible(false)]
	public delegate void _ICaptureNotifierEvents_StationLogChangedEventHandler([MarshalAs(UnmanagedType.BStr), In] string station);
}
