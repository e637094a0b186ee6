/*
 * Bridges COM connection-point events to .NET delegates for the three callbacks of the event
 * interface. The constructor keeps the object's connection point container, and the first add call
 * looks up the connection point and creates the helper list. Each add subscribes a new sink helper
 * through Advise and keeps its cookie. Each remove unsubscribes one matching helper and releases
 * the connection point once the list empties, so the next add starts over. All subscription
 * changes run under a lock on this instance.
 */
namespace Galtarix.ACIClient
{
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;

internal sealed partial class __Client_EventProvider : __Client_Event, IDisposable {
    /// <summary>
    /// Set once by the constructor; Init queries it each time the connection point has to be found
    /// again.
    /// </summary>
    private IConnectionPointContainer m_ConnectionPointContainer;
    /// <summary>
    /// Holds one sink helper per added handler, in subscription order; null until the first add and
    /// again after the last helper is removed.
    /// </summary>
    private ArrayList m_aEventSinkHelpers;
    /// <summary>
    /// Null both before the first subscription and after the last removal; the add methods test it
    /// to decide whether Init must run.
    /// </summary>
    private IConnectionPoint m_ConnectionPoint;

    /// <summary>
    /// Looks up the connection point and starts an empty helper list; callers hold the lock and
    /// call it only when m_ConnectionPoint is null.
    /// </summary>
    private void Init() {
        IConnectionPoint pCP = null;
        // Identifier of the connection point to find, built from its 16 raw bytes.
        Guid guid = new System.Guid(new byte[] { 
            0xa5, 0x40, 0x5f, 0x7f, 0xd3, 0xc5, 0x39, 0x43, 
            0xa7, 0x55, 0x2e, 0x99, 0x28, 0xd2, 0x8, 0x14});
        m_ConnectionPointContainer.FindConnectionPoint(ref guid, out pCP);
        m_ConnectionPoint = (IConnectionPoint)pCP;
        // A new list replaces any earlier one, which is already null by then because the
        // connection point and list are cleared together.
        m_aEventSinkHelpers = new ArrayList();
    }
    /// <summary>
    /// Each handler gets its own helper and Advise call, so adding the same delegate twice makes
    /// two connections with separate cookies.
    /// </summary>
    public  void add_Status(__Client_StatusEventHandler handler)
    {
        lock (this)
        {
            if (m_ConnectionPoint == null) {
                Init();
            }
            __Client_SinkHelper helper = new __Client_SinkHelper();
            int cookie = 0;
            // The cookie returned here is what Unadvise needs later to end this one connection.
            m_ConnectionPoint.Advise(helper, out cookie);
            helper.m_dwCookie = cookie;
            helper.m_StatusDelegate = handler;
            m_aEventSinkHelpers.Add(helper);
        }
    }
    /// <summary>
    /// Removes at most one subscription: the first helper whose Status delegate equals the handler,
    /// comparing target and method. Does nothing if nothing is subscribed or no helper matches.
    /// </summary>
    public  void remove_Status(__Client_StatusEventHandler handler)
    {
        lock (this)
        {
            if (m_aEventSinkHelpers != null) {
                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++) {
                    __Client_SinkHelper helper = (__Client_SinkHelper)m_aEventSinkHelpers[index];
                    if (helper.m_StatusDelegate != null && helper.m_StatusDelegate.Equals(handler)) {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // count was read before RemoveAt, so a value of 1 means the list is now
                        // empty; for example, one handler added then removed releases the
                        // connection point and clears both fields, and a later add calls Init
                        // again.
                        if (count <= 1) {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        // Leaves the loop right after RemoveAt, before the shifted indices and the
                        // stale count could be used.
                        break;
                    }
                }
            }
        }
    }
    /// <summary>
    /// Same scheme as add_Status, storing the handler in the helper's LogUpdated slot.
    /// </summary>
    public  void add_LogUpdated(__Client_LogUpdatedEventHandler handler)
    {
        lock (this)
        {
            if (m_ConnectionPoint == null) {
                Init();
            }
            __Client_SinkHelper helper = new __Client_SinkHelper();
            int cookie = 0;
            m_ConnectionPoint.Advise(helper, out cookie);
            helper.m_dwCookie = cookie;
            helper.m_LogUpdatedDelegate = handler;
            m_aEventSinkHelpers.Add(helper);
        }
    }
    /// <summary>
    /// Mirrors remove_Status, matching on the helper's LogUpdated delegate.
    /// </summary>
    public  void remove_LogUpdated(__Client_LogUpdatedEventHandler handler)
    {
        lock (this)
        {
            if (m_aEventSinkHelpers != null) {
                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++) {
                    __Client_SinkHelper helper = (__Client_SinkHelper)m_aEventSinkHelpers[index];
                    if (helper.m_LogUpdatedDelegate != null && helper.m_LogUpdatedDelegate.Equals(handler)) {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if (count <= 1) {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
    }
    /// <summary>
    /// Same scheme as add_Status, storing the handler in the helper's LicenseStatus slot.
    /// </summary>
    public  void add_LicenseStatus(__Client_LicenseStatusEventHandler handler)
    {
        lock (this)
        {
            if (m_ConnectionPoint == null) {
                Init();
            }
            __Client_SinkHelper helper = new __Client_SinkHelper();
            int cookie = 0;
            m_ConnectionPoint.Advise(helper, out cookie);
            helper.m_dwCookie = cookie;
            helper.m_LicenseStatusDelegate = handler;
            m_aEventSinkHelpers.Add(helper);
        }
    }
    /// <summary>
    /// Mirrors remove_Status, matching on the helper's LicenseStatus delegate.
    /// </summary>
    public  void remove_LicenseStatus(__Client_LicenseStatusEventHandler handler)
    {
        lock (this)
        {
            if (m_aEventSinkHelpers != null) {
                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++) {
                    __Client_SinkHelper helper = (__Client_SinkHelper)m_aEventSinkHelpers[index];
                    if (helper.m_LicenseStatusDelegate != null && helper.m_LicenseStatusDelegate.Equals(handler)) {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if (count <= 1) {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
    }
    /// <summary>
    /// The cast throws InvalidCastException if the object does not implement
    /// IConnectionPointContainer; no connection point is looked up yet.
    /// </summary>
    public __Client_EventProvider(Object container) {
        m_ConnectionPointContainer = (IConnectionPointContainer)container;
    }

    /// <summary>
    /// Calls Finalize directly, then SuppressFinalize stops the garbage collector from calling it
    /// again for this object.
    /// </summary>
    public void Dispose() {
        Finalize();
        GC.SuppressFinalize(this);
    }
}
}
