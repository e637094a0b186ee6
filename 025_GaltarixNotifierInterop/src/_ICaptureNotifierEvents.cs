/*
 * The outgoing event interface that the notifier calls on its listeners. It is dispatch-only, so
 * calls arrive by DispId 1 to 4. _ICaptureNotifierEvents_SinkHelper implements it.
 */
namespace Galtarix.Notifier.Interop
{
	using System;
	using System.Runtime.InteropServices;
	/// <summary>
	/// InterfaceIsIDispatch means events are matched by DispId, not by vtable slot.
	/// </summary>
	[ComImport, Guid("8B602C0B-B981-4487-A893-60DAC2C052BB"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface _ICaptureNotifierEvents
	{
		[DispId(1)]
		void WorkflowStatusChanged([MarshalAs(UnmanagedType.BStr), In] string Workflow, [In] int Status);
		
		[DispId(2)]
		void ActiveDocLogChanged();
		
		[DispId(3)]
		void FinishedDocLogChanged();
		
		[DispId(4)]
		void StationLogChanged([MarshalAs(UnmanagedType.BStr), In] string station);
	}
}
