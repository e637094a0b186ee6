// Stands in for RegAscSc.exe, the release script registration tool: "/f <inf file> /o <log file>
// /n /s" registers the release scripts that the .inf file lists and writes a line per script to
// the log, with "Success" for each one registered. No release script is here (nor AscRelSc.inf):
// it registers none, and its one log line says so.
using System;
using System.IO;

internal static class RegAscSc
{
    private static int Main(string[] args)
    {
        int nInf = Array.FindIndex(args, a => a.Equals("/f", StringComparison.OrdinalIgnoreCase));
        int nLog = Array.FindIndex(args, a => a.Equals("/o", StringComparison.OrdinalIgnoreCase));
        if (nLog >= 0 && nLog + 1 < args.Length)
            File.WriteAllText(args[nLog + 1], string.Format("{0}: no release script is here to register.\r\n",
                                                            nInf >= 0 && nInf + 1 < args.Length ? args[nInf + 1] : ""));
        return 1;
    }
}
