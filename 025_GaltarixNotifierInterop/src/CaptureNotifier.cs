namespace Galtarix.Notifier.Interop
{
	using System.Runtime.InteropServices;

	/// <summary>
	/// The coclass interface that callers create (New CaptureNotifier); it makes a
	/// CaptureNotifierClass.
	/// </summary>
	[ComImport, Guid("9E17C457-3469-423B-A569-0EA302968741"), CoClass(typeof(CaptureNotifierClass))]
	public interface CaptureNotifier : ICaptureNotifier, _ICaptureNotifierEvents_Event
	{
	}

	/// <summary>The notifier's events as .NET events.</summary>
	[ComEventInterface(typeof(_ICaptureNotifierEvents), typeof(_ICaptureNotifierEvents_EventProvider)), ComVisible(false)]
	public interface _ICaptureNotifierEvents_Event
	{
		event _ICaptureNotifierEvents_WorkflowStatusChangedEventHandler WorkflowStatusChanged;
		event _ICaptureNotifierEvents_ActiveDocLogChangedEventHandler ActiveDocLogChanged;
		event _ICaptureNotifierEvents_FinishedDocLogChangedEventHandler FinishedDocLogChanged;
		event _ICaptureNotifierEvents_StationLogChangedEventHandler StationLogChanged;
	}

	/// <summary>A record of the document logs, filled in by the server; no member is used here.</summary>
	public interface CaptureDocRecord
	{
	}

	/// <summary>A record of a station's log, filled in by the server; no member is used here.</summary>
	public interface CaptureStationRecord
	{
	}
}
