// Stands in for KSALicenseUtility.exe, the licence utility's command line: "/a [/SerialNumber=...
// /ProductCode=...] [/q] /LogFile=<file>" activates the product's licence and writes the outcome
// to the log file as [Error] Status and Message. No licence is held here and every licence check
// is refused (see the licence engine's stand-in), so the activation is refused: Status 8010.
using System;
using System.IO;

internal static class KSALicenseUtility
{
    private const int cm_nNotLicensed = 8010;

    private static int Main(string[] args)
    {
        foreach (string strArg in args)
        {
            if (strArg.StartsWith("/LogFile=", StringComparison.OrdinalIgnoreCase))
                File.WriteAllText(strArg.Substring(9), "[Error]\r\nStatus=" + cm_nNotLicensed +
                                  "\r\nMessage=The licence was not activated: no licence can be activated here.\r\n");
        }
        return cm_nNotLicensed;
    }
}
