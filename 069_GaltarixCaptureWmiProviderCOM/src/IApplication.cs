/*
 * Declares the dual COM interface for a published capture application, so both late-bound
 * scripting callers and early-bound clients can reach it.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.Capture.WmiProviderCOM
{
    [Guid("120E9B12-6536-46bb-A929-D4B3CA1BB4DD")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IApplication
    {
        UInt32 QueueId
        {
            get;
        }

        string CaptureUserName
        {
            get;
            set;
        }

        UInt32 BatchesCompleted
        {
            get;
            set;
        }

        UInt32 DocumentsCompleted
        {
            get;
            set;
        }

        UInt32 PagesCompleted
        {
            get;
            set;
        }

        UInt32 BatchesRejected
        {
            get;
            set;
        }

        string ActiveBatchName
        {
            get;
            set;
        }

        /// <summary>
        /// Application implements this by passing the call straight to the inner WmiProvider
        /// object's Revoke.
        /// </summary>
        void Revoke();
    }
}
