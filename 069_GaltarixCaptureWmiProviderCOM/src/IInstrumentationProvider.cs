/*
 * Dual COM interface through which clients publish an application for a queue and get its wrapper
 * back.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.WmiProviderCOM
{
    [Guid("D8E6C19D-8783-40ad-9D97-29CA339A2A65")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IInstrumentationProvider
    {
        IApplication PublishApplication(int queueId);
    }
}
