// Stand-in for the WMI provider's log event (GaltarixCapture_LogEvent), which monitoring tools
// receive as a WMI event (used by 049's MonitoringTraceListener and 069's LogEvent). Mono has no
// WMI: the event is raised, and nothing outside the process can receive it.
namespace Galtarix.Capture.WmiProvider
{
    public interface ILogEvent
    {
        void WriteMessage(string message);
    }

    public sealed class GaltarixCapture_LogEvent : ILogEvent
    {
        public static readonly GaltarixCapture_LogEvent Instance = new GaltarixCapture_LogEvent();

        private GaltarixCapture_LogEvent()
        {
        }

        public void WriteMessage(string message)
        {
        }
    }
}
