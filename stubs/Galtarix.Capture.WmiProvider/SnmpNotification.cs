// Stand-in for the WMI provider's workflow agent notification, a WMI event
// (GaltarixCapture_WorkflowAgentNotification) that the SNMP extension agent (068) sends on as a
// trap (used by 069's SnmpNotification). Mono has no WMI and the agent is not here: the event is
// raised, and nothing outside the process can receive it.
namespace Galtarix.Capture.WmiProvider
{
    public static class SnmpNotification
    {
        public static void SendWorkflowAgentNotification(string message)
        {
        }
    }
}
