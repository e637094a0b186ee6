/*
 * COM-creatable entry point that publishes an application through the WmiProvider layer and wraps
 * the result in an Application for COM callers.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.WmiProviderCOM
{
    [Guid("DC68537B-40D6-4714-AA40-DADB826A13E3")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public sealed class InstrumentationProvider : IInstrumentationProvider
    {
        #region IInstrumentationProvider Members

        public IApplication PublishApplication(int queueId)
        {
            Application result = new Application();
            // In an unchecked context, a negative queueId such as -1 becomes 4294967295.
            result.application = Galtarix.Capture.WmiProvider.InstrumentationProvider.PublishApplication((UInt32)queueId);
            return result;
        }

        #endregion
    }

}
