/*
 * Dual COM interface letting clients send a workflow agent notification message through the SNMP
 * notification code.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.WmiProviderCOM
{
    [Guid("D9B38286-7492-428f-AE3F-94EC7DF78772")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ISnmpNotification
    {
        void SendWorkflowAgentNotification(string message);
    }
}
