/*
 * Dual COM interface through which clients pass a message to the capture log event object.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.WmiProviderCOM
{
    [Guid("E8F2F732-2FF6-42e8-9727-87812A66FC67")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface ILogEvent
    {
        void WriteMessage(string Message);
    }
}
