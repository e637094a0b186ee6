using System;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.BatchNotification
{
    /// <summary>
	/// This would be the definition of a "callback interface".  What makes
    /// it a callback interface is that it is referenced in the [source]
    /// section of the coclass definition.
    /// </summary>
    [ComVisible(true)]
    [Guid("7c96389a-b5d6-4065-9ea3-2842c1b43df0")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IBatchNotificationEvents
    {
        /// <summary>
        /// COM clients dispatch by this id, so changing it breaks existing event sinks.
        /// </summary>
        [DispId(1)]
        void BatchAvailableEventHandler();
    }
}
