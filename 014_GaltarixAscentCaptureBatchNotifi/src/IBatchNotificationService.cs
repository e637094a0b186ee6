/*
 * Declares the service operations for registering a local process id, adding or removing
 * workstations by URI, and signalling batch availability.
 */
using System;

namespace Galtarix.AscentCapture.BatchNotification
{
    public interface IBatchNotificationService
    {
        void RegisterProcessIdLocally(Int32 lACProcessId);

        void RegisterWorkstation(string strUri);

        void UnregisterWorkstation(string strUri);

        void ServiceBatchAvailableEventHandler(Int32 lACProcessId);

    }
}
