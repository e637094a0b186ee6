// Stand-in for the suite's WMI provider, which publishes the capture site and its applications as
// WMI instances for monitoring tools. Mono has no WMI: an instance is made, and nothing outside
// the process can see it.
namespace Galtarix.Capture.WmiProvider
{
    /// <summary>The capture site as published for monitoring.</summary>
    public interface ICaptureSite
    {
    }

    public static class InstrumentationProvider
    {
        private class CaptureSite : ICaptureSite
        {
        }

        public static ICaptureSite PublishSite()
        {
            return new CaptureSite();
        }
    }
}
