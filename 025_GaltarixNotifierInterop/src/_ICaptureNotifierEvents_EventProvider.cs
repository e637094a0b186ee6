using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Galtarix.Notifier.Interop {
// EVENT PROVIDER =============================================================
internal sealed partial class _ICaptureNotifierEvents_EventProvider : Galtarix.Notifier.Interop._ICaptureNotifierEvents_Event, System.IDisposable
{
	private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
	/// <summary>
	/// Holds one sink helper per added handler, each with one delegate and its own cookie. It is
	/// null before the first add and after the last removal.
	/// </summary>
	private System.Collections.ArrayList m_aEventSinkHelpers;
	private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

	// EventProvider Initialization
	private void Init()
	{
		System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
		// The event interface IID whose connection point is looked up on the container.
		Guid gEvtIID = new Guid(new Byte[] { 11, 44, 96, 139, 129, 185, 135, 68, 168, 147, 96, 218, 194, 192, 82, 187 });

		System.Runtime.InteropServices.ComTypes.IConnectionPointContainer pCPContainer = this.m_ConnectionPointContainer;
		// Init runs only from the add methods, so the container is connected only once a handler
		// is added.
		pCPContainer.FindConnectionPoint(ref gEvtIID, out pCP);

		this.m_ConnectionPoint = (System.Runtime.InteropServices.ComTypes.IConnectionPoint)pCP;

		// initialize event sink helpers
		this.m_aEventSinkHelpers = new System.Collections.ArrayList();
	}

	// Advise/Unadvise the sink in the helper categories
	public void add_WorkflowStatusChanged(Galtarix.Notifier.Interop._ICaptureNotifierEvents_WorkflowStatusChangedEventHandler dlgtWorkflowStatusChangedDelegate)
	{
		// Add and remove lock the same object, so Init, the helper list and the connection point
		// change together.
		lock (this)
		{
			// This is reached on the first add and again after the last removal has cleared the
			// connection point.
			if (null == this.m_ConnectionPoint)
			{
				Init();
			}
			// Creates the sink helper that will handle events from the category.
			_ICaptureNotifierEvents_SinkHelper EvtSinkHelper  = new _ICaptureNotifierEvents_SinkHelper();
			int k;
			// Each handler gets its own Advise, so three handlers mean three connections to the
			// source. The cookie is kept to Unadvise exactly this one later.
			this.m_ConnectionPoint.Advise(EvtSinkHelper, out k);
			EvtSinkHelper.m_dwCookie = k;
			// Hookup the User event handler
			EvtSinkHelper.m_WorkflowStatusChangedDelegate = dlgtWorkflowStatusChangedDelegate;

			// Add the helper to our list
			this.m_aEventSinkHelpers.Add(EvtSinkHelper);
		}
	}

	public void remove_WorkflowStatusChanged(Galtarix.Notifier.Interop._ICaptureNotifierEvents_WorkflowStatusChangedEventHandler dlgtWorkflowStatusChangedDelegate)
	{
		lock (this)
		{
			// With no helpers the list is null, so removing a handler then does nothing.
			if ((null != m_aEventSinkHelpers)) // Do we have any helpers? else fast return.
			{
				// The count is read before RemoveAt. A count of 1 means the list is empty after
				// removal, which triggers the release below.
				int intCount = m_aEventSinkHelpers.Count;
				for (int i = 0; i < intCount; i++)
				{
					_ICaptureNotifierEvents_SinkHelper EvtSinkHelper = (_ICaptureNotifierEvents_SinkHelper)m_aEventSinkHelpers[i];

					// Delegate Equals compares target and method. Only the first matching helper
					// is removed, so a handler added twice must be removed twice. A handler never
					// added is ignored.
					if (null != EvtSinkHelper.m_WorkflowStatusChangedDelegate && (EvtSinkHelper.m_WorkflowStatusChangedDelegate.Equals(dlgtWorkflowStatusChangedDelegate)))
					{
						// We found the helper
						m_aEventSinkHelpers.RemoveAt(i);
						// Unadvise the category and release the object ref.
						m_ConnectionPoint.Unadvise(EvtSinkHelper.m_dwCookie);

						// What if there are no more helpers?
						if (intCount <= 1)
						{
							// Release our connection point and let GC handle the rest.
							System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
							// Clearing both fields lets the next add run Init again and build a
							// fresh list.
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						// Leave at once, because RemoveAt shifted the indices and the count is now
						// stale.
						break;
					} // If (found)
				} // For
			} // If (have helpers)
		}
	}

	// Advise/Unadvise the sink in the helper categories
	public void add_ActiveDocLogChanged(Galtarix.Notifier.Interop._ICaptureNotifierEvents_ActiveDocLogChangedEventHandler dlgtActiveDocLogChangedDelegate)
	{
		lock (this)
		{
			// This follows the same lazy connect as the WorkflowStatusChanged add.
			if (null == this.m_ConnectionPoint)
			{
				Init();
			}
			// Creates the sink helper that will handle events from the category.
			_ICaptureNotifierEvents_SinkHelper EvtSinkHelper  = new _ICaptureNotifierEvents_SinkHelper();
			int k;
			this.m_ConnectionPoint.Advise(EvtSinkHelper, out k);
			EvtSinkHelper.m_dwCookie = k;
			// Hookup the User event handler
			EvtSinkHelper.m_ActiveDocLogChangedDelegate = dlgtActiveDocLogChangedDelegate;

			// Add the helper to our list
			this.m_aEventSinkHelpers.Add(EvtSinkHelper);
		}
	}

	public void remove_ActiveDocLogChanged(Galtarix.Notifier.Interop._ICaptureNotifierEvents_ActiveDocLogChangedEventHandler dlgtActiveDocLogChangedDelegate)
	{
		lock (this)
		{
			// This follows the same rules as remove_WorkflowStatusChanged and shares its list and
			// connection point.
			if ((null != m_aEventSinkHelpers)) // Do we have any helpers? else fast return.
			{
				int intCount = m_aEventSinkHelpers.Count;
				for (int i = 0; i < intCount; i++)
				{
					_ICaptureNotifierEvents_SinkHelper EvtSinkHelper = (_ICaptureNotifierEvents_SinkHelper)m_aEventSinkHelpers[i];

					if (null != EvtSinkHelper.m_ActiveDocLogChangedDelegate && (EvtSinkHelper.m_ActiveDocLogChangedDelegate.Equals(dlgtActiveDocLogChangedDelegate)))
					{
						// We found the helper
						m_aEventSinkHelpers.RemoveAt(i);
						// Unadvise the category and release the object ref.
						m_ConnectionPoint.Unadvise(EvtSinkHelper.m_dwCookie);

						// What if there are no more helpers?
						if (intCount <= 1)
						{
							// Release our connection point and let GC handle the rest.
							System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					} // If (found)
				} // For
			} // If (have helpers)
		}
	}

	// Advise/Unadvise the sink in the helper categories
	public void add_FinishedDocLogChanged(Galtarix.Notifier.Interop._ICaptureNotifierEvents_FinishedDocLogChangedEventHandler dlgtFinishedDocLogChangedDelegate)
	{
		lock (this)
		{
			// This follows the same lazy connect as the WorkflowStatusChanged add.
			if (null == this.m_ConnectionPoint)
			{
				Init();
			}
			// Creates the sink helper that will handle events from the category.
			_ICaptureNotifierEvents_SinkHelper EvtSinkHelper  = new _ICaptureNotifierEvents_SinkHelper();
			int k;
			this.m_ConnectionPoint.Advise(EvtSinkHelper, out k);
			EvtSinkHelper.m_dwCookie = k;
			// Hookup the User event handler
			EvtSinkHelper.m_FinishedDocLogChangedDelegate = dlgtFinishedDocLogChangedDelegate;

			// Add the helper to our list
			this.m_aEventSinkHelpers.Add(EvtSinkHelper);
		}
	}

	public void remove_FinishedDocLogChanged(Galtarix.Notifier.Interop._ICaptureNotifierEvents_FinishedDocLogChangedEventHandler dlgtFinishedDocLogChangedDelegate)
	{
		lock (this)
		{
			// This follows the same rules as remove_WorkflowStatusChanged and shares its list and
			// connection point.
			if ((null != m_aEventSinkHelpers)) // Do we have any helpers? else fast return.
			{
				int intCount = m_aEventSinkHelpers.Count;
				for (int i = 0; i < intCount; i++)
				{
					_ICaptureNotifierEvents_SinkHelper EvtSinkHelper = (_ICaptureNotifierEvents_SinkHelper)m_aEventSinkHelpers[i];

					if (null != EvtSinkHelper.m_FinishedDocLogChangedDelegate && (EvtSinkHelper.m_FinishedDocLogChangedDelegate.Equals(dlgtFinishedDocLogChangedDelegate)))
					{
						// We found the helper
						m_aEventSinkHelpers.RemoveAt(i);
						// Unadvise the category and release the object ref.
						m_ConnectionPoint.Unadvise(EvtSinkHelper.m_dwCookie);

						// What if there are no more helpers?
						if (intCount <= 1)
						{
							// Release our connection point and let GC handle the rest.
							System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					} // If (found)
				} // For
			} // If (have helpers)
		}
	}

	// Advise/Unadvise the sink in the helper categories
	public void add_StationLogChanged(Galtarix.Notifier.Interop._ICaptureNotifierEvents_StationLogChangedEventHandler dlgtStationLogChangedDelegate)
	{
		lock (this)
		{
			// This follows the same lazy connect as the WorkflowStatusChanged add.
			if (null == this.m_ConnectionPoint)
			{
				Init();
			}
			// Creates the sink helper that will handle events from the category.
			_ICaptureNotifierEvents_SinkHelper EvtSinkHelper  = new _ICaptureNotifierEvents_SinkHelper();
			int k;
			this.m_ConnectionPoint.Advise(EvtSinkHelper, out k);
			EvtSinkHelper.m_dwCookie = k;
			// Hookup the User event handler
			EvtSinkHelper.m_StationLogChangedDelegate = dlgtStationLogChangedDelegate;

			// Add the helper to our list
			this.m_aEventSinkHelpers.Add(EvtSinkHelper);
		}
	}

	public void remove_StationLogChanged(Galtarix.Notifier.Interop._ICaptureNotifierEvents_StationLogChangedEventHandler dlgtStationLogChangedDelegate)
	{
		lock (this)
		{
			// This follows the same rules as remove_WorkflowStatusChanged and shares its list and
			// connection point.
			if ((null != m_aEventSinkHelpers)) // Do we have any helpers? else fast return.
			{
				int intCount = m_aEventSinkHelpers.Count;
				for (int i = 0; i < intCount; i++)
				{
					_ICaptureNotifierEvents_SinkHelper EvtSinkHelper = (_ICaptureNotifierEvents_SinkHelper)m_aEventSinkHelpers[i];

					if (null != EvtSinkHelper.m_StationLogChangedDelegate && (EvtSinkHelper.m_StationLogChangedDelegate.Equals(dlgtStationLogChangedDelegate)))
					{
						// We found the helper
						m_aEventSinkHelpers.RemoveAt(i);
						// Unadvise the category and release the object ref.
						m_ConnectionPoint.Unadvise(EvtSinkHelper.m_dwCookie);

						// What if there are no more helpers?
						if (intCount <= 1)
						{
							// Release our connection point and let GC handle the rest.
							System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					} // If (found)
				} // For
			} // If (have helpers)
		}
	}

	// Construction: keep the source's connection point container
	public _ICaptureNotifierEvents_EventProvider(Object pIUnk)
	{
		// The cast throws InvalidCastException if the object does not implement
		// IConnectionPointContainer.
		m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)pIUnk;
	}

	public void Dispose()
	{
		Finalize();
		System.GC.SuppressFinalize(this);
	}
}    // class _ICaptureNotifierEvents_EventProvider

}
