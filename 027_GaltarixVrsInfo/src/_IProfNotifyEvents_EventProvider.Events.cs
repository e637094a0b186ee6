using System.Runtime.InteropServices;

namespace Galtarix.VrsInfo
{
    // The provider's accessors as the event of _IProfNotifyEvents_Event, and the clean-up that
    // Dispose calls: every sink is unadvised and the connection point released.
    internal sealed partial class _IProfNotifyEvents_EventProvider
    {
        event _IProfNotifyEvents_ProfileModifiedEventHandler _IProfNotifyEvents_Event.ProfileModified
        {
            add { add_ProfileModified(value); }
            remove { remove_ProfileModified(value); }
        }

        private void Finalize()
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    return;
                foreach (_IProfNotifyEvents_SinkHelper oSink in m_aEventSinkHelpers)
                    m_ConnectionPoint.Unadvise(oSink.m_dwCookie);
                Marshal.ReleaseComObject(m_ConnectionPoint);
                m_ConnectionPoint = null;
                m_aEventSinkHelpers = null;
            }
        }
    }
}
