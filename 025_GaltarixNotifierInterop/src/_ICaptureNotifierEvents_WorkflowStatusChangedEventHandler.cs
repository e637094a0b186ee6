/*
 * A handler for WorkflowStatusChanged that receives the workflow name and an int status.
 */
namespace Galtarix.Notifier.Interop
{
	using System.Runtime.InteropServices;
	[ComVisible(false)]
	public delegate void _ICaptureNotifierEvents_WorkflowStatusChangedEventHandler([MarshalAs(UnmanagedType.BStr), In] string Workflow, [In] int Status);
}
