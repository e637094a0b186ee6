/*
 * Bridges COM connection-point events to .NET handlers for the ProfileModified event. On the first
 * add, the connection point is looked up lazily, and each added handler gets its own sink helper
 * that is advised separately. Each helper keeps its cookie so the remove path can unadvise it.
 * When the last helper is removed, the connection point is released and both fields are cleared,
 * so a later add runs Init again. Add and remove both lock on this instance.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;

namespace Galtarix.VrsInfo
{
    /// <summary> 
    ///This class contains the implementation of IProfNotify Events.
    ///</summary>
    internal sealed partial class _IProfNotifyEvents_EventProvider : _IProfNotifyEvents_Event, IDisposable
    {
        private void Init()
        {
            IConnectionPoint pcp = null;

            // These bytes are the interface ID of the outgoing event interface;
            // FindConnectionPoint uses it to pick the matching connection point.
            Guid g = new Guid(new byte[] { 0x8a, 0x4b, 0x8e, 0x7b, 0xb6, 0x75, 0x59, 0x4b, 0x9F, 0x9A, 0x30, 0x1c, 0x17, 0x4f, 0x5A, 0x64 });
            m_ConnectionPointContainer.FindConnectionPoint(ref g, out pcp);
            m_ConnectionPoint = (IConnectionPoint)pcp;

            // The list is created together with the connection point, so it is non-null whenever
            // m_ConnectionPoint is set.
            m_aEventSinkHelpers = new ArrayList();
        }

        /// <summary> 
        ///This is the Add method for the ProfileModified event.
        ///</summary>
        public void add_ProfileModified(_IProfNotifyEvents_ProfileModifiedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                    Init();

                _IProfNotifyEvents_SinkHelper eventSinkHelper = new _IProfNotifyEvents_SinkHelper();
                int cookie;
                // Advise returns a cookie, and Unadvise later needs that cookie to disconnect this
                // exact sink.
                m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
                eventSinkHelper.m_dwCookie = cookie;
                eventSinkHelper.m_ProfileModifiedDelegate = handler;
                m_aEventSinkHelpers.Add(eventSinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary> 
        ///This is the Remove method for the ProfileModified event.
        ///</summary>
        public void remove_ProfileModified(_IProfNotifyEvents_ProfileModifiedEventHandler handler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    // The count is taken before removal, so a count of 1 means the list is now
                    // empty. For example, with one handler, count is 1, the entry is removed, and
                    // the connection point is released.
                    int count = m_aEventSinkHelpers.Count;
                    for (int index = 0; index < count; index++)
                    {
                        _IProfNotifyEvents_SinkHelper eventSinkHelper = (_IProfNotifyEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if (null != eventSinkHelper.m_ProfileModifiedDelegate && eventSinkHelper.m_ProfileModifiedDelegate.Equals(handler))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                            if (1 >= count)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            // Only the first matching helper is removed, so a handler added twice
                            // must be removed twice. Breaking also avoids using shifted indexes
                            // after RemoveAt.
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }

        public _IProfNotifyEvents_EventProvider(object container) : base()
        {
            // The cast fails here if the container does not implement IConnectionPointContainer.
            m_ConnectionPointContainer = (IConnectionPointContainer)container;
        }

        private IConnectionPointContainer m_ConnectionPointContainer;
        private ArrayList m_aEventSinkHelpers;
        private IConnectionPoint m_ConnectionPoint;

        public void Dispose()
        {
            // Finalize is called directly, and GC.SuppressFinalize keeps the collector from
            // calling it a second time.
            Finalize();
            GC.SuppressFinalize(this);
        }
    }
}
