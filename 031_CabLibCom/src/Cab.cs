/*
 * Exposes cabinet compression and extraction to COM clients by wrapping the CabLib Compress and
 * Extract classes. Each call creates a new worker object, so no state is shared between calls.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.CabLib;


namespace CabLibCom
{
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("2993AE8B-E684-446B-A1C3-519C8F69A0E8")]
    [ComVisible(true)]
    public class Cab : ICab
    {
        public void CompressFolder(string cabFileName, string sourceFolder)
        {
            Compress objCompress = new Compress();
            // Source folder goes first and cabinet name second, the reverse of this method's own
            // parameters.
            objCompress.CompressFolder(sourceFolder, cabFileName, "*.*", 0, 2 | 0x80);
        }

        public void DecompressFolder(string cabFileName, string destinationFolder)
        {
            Extract objExtract = new Extract();
            objExtract.ExtractFile(cabFileName, destinationFolder);
        }

    }
}
