/*
 * Subscribers reach the COM source's events through the explicit interface events below, each
 * forwarding the delegate unchanged to the provider's add_ or remove_ method. Finalize then takes
 * the lock on the provider and undoes every subscription still held.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.Notifier.Interop
{
	// The provider's accessors as the events of _ICaptureNotifierEvents_Event, and the clean-up that
	// Dispose calls: every sink is unadvised and the connection point released.
	internal sealed partial class _ICaptureNotifierEvents_EventProvider
	{
		/// <summary>
		/// These are explicit implementations, so they are reachable only through an
		/// _ICaptureNotifierEvents_Event reference.
		/// </summary>
		event _ICaptureNotifierEvents_WorkflowStatusChangedEventHandler _ICaptureNotifierEvents_Event.WorkflowStatusChanged
		{
			add { add_WorkflowStatusChanged(value); }
			remove { remove_WorkflowStatusChanged(value); }
		}

		event _ICaptureNotifierEvents_ActiveDocLogChangedEventHandler _ICaptureNotifierEvents_Event.ActiveDocLogChanged
		{
			add { add_ActiveDocLogChanged(value); }
			remove { remove_ActiveDocLogChanged(value); }
		}

		event _ICaptureNotifierEvents_FinishedDocLogChangedEventHandler _ICaptureNotifierEvents_Event.FinishedDocLogChanged
		{
			add { add_FinishedDocLogChanged(value); }
			remove { remove_FinishedDocLogChanged(value); }
		}

		event _ICaptureNotifierEvents_StationLogChangedEventHandler _ICaptureNotifierEvents_Event.StationLogChanged
		{
			add { add_StationLogChanged(value); }
			remove { remove_StationLogChanged(value); }
		}

		private void Finalize()
		{
			lock (this)
			{
				// After the first clean-up the connection point is null, so a repeated call
				// returns here without unadvising again.
				if (m_ConnectionPoint == null)
					return;
				// Each sink's cookie is handed back before the connection point is released, since
				// Unadvise needs the live connection point.
				foreach (_ICaptureNotifierEvents_SinkHelper oSink in m_aEventSinkHelpers)
					m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
				Marshal.ReleaseComObject(m_ConnectionPoint);
				// Nulling both fields keeps the early return above effective.
				m_ConnectionPoint = null;
				m_aEventSinkHelpers = null;
			}
		}
	}
}
