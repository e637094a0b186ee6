using System;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace Galtarix.CabLib
{
    /// <summary>
    /// Packs the files of a folder into one cabinet file. The cabinet is written by Debian's gcab
    /// (on the path), which Extract runs too.
    /// </summary>
    public class Compress
    {
        /// <summary>
        /// Packs every file under strFolder (its subfolders too) whose name fits strFilter, each by its
        /// path below the folder, MSZIP-compressed. nSize and nFlags are the cabinet options of the
        /// callers (split size, compression); gcab writes one cabinet and takes neither.
        /// </summary>
        public void CompressFolder(string strFolder, string strCabFile, string strFilter, int nSize, int nFlags)
        {
            string strRoot = Path.GetFullPath(strFolder).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string[] astrFiles = Directory.GetFiles(strRoot, strFilter, SearchOption.AllDirectories)
                .Select(strFile => Gcab.Quote(strFile.Substring(strRoot.Length))).ToArray();
            Gcab.Run(strRoot, "-c -z " + Gcab.Quote(Path.GetFullPath(strCabFile)) + " " + string.Join(" ", astrFiles));
        }
    }

    /// <summary>Unpacks a cabinet file.</summary>
    public class Extract
    {
        /// <summary>Writes every file of the cabinet under strFolder, making folders as needed and replacing files there.</summary>
        public void ExtractFile(string strCabFile, string strFolder)
        {
            Gcab.Run(null, "-x -C " + Gcab.Quote(Path.GetFullPath(strFolder)) + " " + Gcab.Quote(Path.GetFullPath(strCabFile)));
        }
    }

    /// <summary>Runs gcab; a failure throws IOException with its message.</summary>
    internal static class Gcab
    {
        internal static string Quote(string strArgument)
        {
            return "\"" + strArgument.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
        }

        internal static void Run(string strFolder, string strArguments)
        {
            ProcessStartInfo oInfo = new ProcessStartInfo("gcab", strArguments)
            {
                UseShellExecute = false,
                RedirectStandardError = true,
                WorkingDirectory = strFolder ?? Environment.CurrentDirectory
            };
            using (Process oGcab = Process.Start(oInfo))
            {
                string strError = oGcab.StandardError.ReadToEnd();
                oGcab.WaitForExit();
                if (oGcab.ExitCode != 0)
                    throw new IOException("gcab " + strArguments + ": " + strError.Trim());
            }
        }
    }
}
