// Stand-in for the suite's WMI provider, which publishes the capture site and its applications as
// WMI instances for monitoring tools. Mono has no WMI: an instance is made, and nothing outside
// the process can see it. A published application (069's facade) keeps the statistics set on it.
namespace Galtarix.Capture.WmiProvider
{
    /// <summary>The capture site as published for monitoring.</summary>
    public interface ICaptureSite
    {
    }

    /// <summary>A queue's statistics as published for monitoring, until it is revoked.</summary>
    public interface IApplication
    {
        uint QueueId { get; }
        string CaptureUserName { get; set; }
        uint BatchesCompleted { get; set; }
        uint DocumentsCompleted { get; set; }
        uint PagesCompleted { get; set; }
        uint BatchesRejected { get; set; }
        string ActiveBatchName { get; set; }
        void Revoke();
    }

    public static class InstrumentationProvider
    {
        private class Application : IApplication
        {
            public Application(uint queueId)
            {
                QueueId = queueId;
            }

            public uint QueueId { get; private set; }
            public string CaptureUserName { get; set; }
            public uint BatchesCompleted { get; set; }
            public uint DocumentsCompleted { get; set; }
            public uint PagesCompleted { get; set; }
            public uint BatchesRejected { get; set; }
            public string ActiveBatchName { get; set; }

            public void Revoke()
            {
            }
        }

        public static IApplication PublishApplication(uint queueId)
        {
            return new Application(queueId);
        }

        private class CaptureSite : ICaptureSite
        {
        }

        public static ICaptureSite PublishSite()
        {
            return new CaptureSite();
        }
    }
}
