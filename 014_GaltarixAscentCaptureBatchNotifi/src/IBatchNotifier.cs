using System;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.BatchNotification
{
    /// <summary>
	/// This would be the definition of the "default interface".  What makes
    /// it the default interface is that its corresponding "IDispatch" or
    /// "Dual" subinterface is referenced in the [default] section of the
    /// coclass definition.
    /// </summary>

    public delegate void BatchAvailableEventDelegate();
        
    /// <summary>
    /// The Guid is the interface identity seen by COM clients; changing it requires
    /// re-registration.
    /// </summary>
    [ComVisible(true)]
    [Guid("50a97216-7ea2-4619-b76b-9a5a7386119a")]
    public interface IBatchNotifier
    {
        /// <summary>
        /// Starts waiting for batch-ready signals for the given process, polling at the given
        /// interval.
        /// </summary>
        void EnableBatchNotificationEvents(Int32 lACProcessID, Int32 nWaitInterval);
        void DisableBatchNotificationEvents();
        void RaiseBatchAvailableEvent(Int32 lACProcessID);

        void KFSSetNotificationXML(string strNotificationXML);
        void KFSBatchNotify(string reason);
        /// <summary>
        /// Returns parallel arrays; keys[i] pairs with values[i].
        /// </summary>
        void KFSGetMacros(out string[] keys, out string[] values);
        /// <summary>
        /// The three arrays are read as parallel, index for index, so their lengths should match.
        /// </summary>
        string KFSSetMacroValues(string[] keys, string[] values, string[] expandedValues);
        void KFSShutdown();
	}
}
