/*
 * Declares the IUnknown-based COM interface that Cab implements; clients bind through its vtable,
 * identified by the fixed GUID, not IDispatch.
 */
using System;
using System.Runtime.InteropServices;

namespace CabLibCom
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("B9181150-7FC6-46D4-9B86-D7C503B87E01")]
    public interface ICab
    {
        void CompressFolder(string cabFileName, string sourceFolder);
        void DecompressFolder(string cabFileName, string destinationFolder);
    }
}
