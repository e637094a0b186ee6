/*
 * Creates or opens a machine-wide named event for a process id, for example
 * Global\GaltarixBatchNotificationEvent_1234 for id 1234.
 */
using System.Threading;
using System.Security.Principal;
using System.Security.AccessControl;


namespace Galtarix.AscentCapture.BatchNotification
{
    static class Utility
    {
        public static EventWaitHandle CreateEvent(int processId)
        {
            string eventName = "Global\\GaltarixBatchNotificationEvent_" + processId.ToString();
            bool bCreateNew;
            // The access rule grants the well-known Everyone SID full control, so processes under
            // other accounts can open the event.
            EventWaitHandleSecurity ews = new EventWaitHandleSecurity();
            EventWaitHandleAccessRule ewar = new EventWaitHandleAccessRule(
			new SecurityIdentifier(WellKnownSidType.WorldSid, null),
			EventWaitHandleRights.FullControl, AccessControlType.Allow);
            ews.AddAccessRule(ewar);
            // The event starts signalled and resets manually; if it already exists, the existing
            // event is opened instead.
            EventWaitHandle ewh = new EventWaitHandle(true, EventResetMode.ManualReset, 
                eventName, out bCreateNew, ews);
            return ewh;
        }
    }
}
