/*
 * Receives the notifier's event calls and passes each one to its matching delegate field, with
 * arguments unchanged. When that field is null the event is dropped and nothing else happens. The
 * delegates and m_dwCookie are public fields, so code that builds a sink assigns them after the
 * constructor has set them to null and 0.
 */
namespace Galtarix.Notifier.Interop
{
	using System.Runtime.InteropServices;
	/// <summary>
	/// ClassInterfaceType.None exposes only _ICaptureNotifierEvents to COM, and FHidden keeps the
	/// type out of type library browsing.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FHidden), ClassInterface(ClassInterfaceType.None)]
	public sealed class _ICaptureNotifierEvents_SinkHelper : _ICaptureNotifierEvents
	{
		/// <summary>
		/// Only one delegate is stored per event kind. Assigning a new one replaces the old one
		/// unless the delegates were combined first.
		/// </summary>
		public _ICaptureNotifierEvents_WorkflowStatusChangedEventHandler m_WorkflowStatusChangedDelegate;
		public _ICaptureNotifierEvents_ActiveDocLogChangedEventHandler m_ActiveDocLogChangedDelegate;
		public _ICaptureNotifierEvents_FinishedDocLogChangedEventHandler m_FinishedDocLogChangedDelegate;
		public _ICaptureNotifierEvents_StationLogChangedEventHandler m_StationLogChangedDelegate;
		public int m_dwCookie;
		/// <summary>
		/// a is the workflow name and b the status int; both are passed on unchanged.
		/// </summary>
		public void WorkflowStatusChanged(string a, int b){
			if (this.m_WorkflowStatusChangedDelegate != null)
			{
				this.m_WorkflowStatusChangedDelegate(a, b);
				return;
			}
		}
		public void ActiveDocLogChanged(){
			if (this.m_ActiveDocLogChangedDelegate != null)
			{
				this.m_ActiveDocLogChangedDelegate();
				return;
			}
		}
		public void FinishedDocLogChanged(){
			if (this.m_FinishedDocLogChangedDelegate != null)
			{
				this.m_FinishedDocLogChangedDelegate();
				return;
			}
		}
		public void StationLogChanged(string a){
			if (this.m_StationLogChangedDelegate != null)
			{
				this.m_StationLogChangedDelegate(a);
				return;
			}
		}
		/// <summary>
		/// Internal, so only code in this assembly can create a sink.
		/// </summary>
		internal _ICaptureNotifierEvents_SinkHelper(){
			this.m_dwCookie = 0;
			this.m_WorkflowStatusChangedDelegate = null;
			this.m_ActiveDocLogChangedDelegate = null;
			this.m_FinishedDocLogChangedDelegate = null;
			this.m_StationLogChangedDelegate = null;
		}
	}
}
