/*
 * COM-creatable logger that forwards each message to the WmiProvider log event object.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.WmiProviderCOM
{
    [Guid("0CCDFAD4-3398-4649-8E9C-15776ACC6A2D")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public sealed class LogEvent : ILogEvent
    {
        /// <summary>
        /// Read once from the shared Instance property when this LogEvent is constructed, then
        /// reused for every WriteMessage call.
        /// </summary>
        Galtarix.Capture.WmiProvider.ILogEvent logEvent = Galtarix.Capture.WmiProvider.GaltarixCapture_LogEvent.Instance;
        #region ILogEvent Members

        public void WriteMessage(string message)
        {
            logEvent.WriteMessage(message);
        }

        #endregion
    }

  
}
