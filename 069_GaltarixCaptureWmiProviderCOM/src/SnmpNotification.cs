/*
 * COM-creatable, stateless adapter: each call forwards the message unchanged to the static
 * WmiProvider SnmpNotification method, so separate instances behave identically.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.WmiProviderCOM
{
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("6047105F-26F3-4627-BC6F-5AC030298CD7")]
    [ComVisible(true)]
    public sealed  class SnmpNotification : ISnmpNotification
    {
        #region ISnmpNotification Members

        public void SendWorkflowAgentNotification(string message)
        {
            Galtarix.Capture.WmiProvider.SnmpNotification.SendWorkflowAgentNotification(message);
        }

        #endregion
    }
}
