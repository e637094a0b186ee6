using System;
using System.IO;
using System.IO.Compression;

namespace Galtarix.CabLib
{
    /// <summary>
    /// Packs the files of a folder into one archive. The archive is a ZIP file (no cabinet library
    /// is to be had here), which Extract unpacks; a Windows cabinet made elsewhere cannot be read.
    /// </summary>
    public class Compress
    {
        /// <summary>
        /// Packs every file under strFolder (its subfolders too) whose name fits strFilter, each by its
        /// path below the folder. nSize and nFlags are the cabinet options of the callers (split
        /// size, compression); a ZIP file needs neither.
        /// </summary>
        public void CompressFolder(string strFolder, string strCabFile, string strFilter, int nSize, int nFlags)
        {
            string strRoot = Path.GetFullPath(strFolder).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            using (ZipArchive oArchive = ZipFile.Open(strCabFile, ZipArchiveMode.Create))
            {
                foreach (string strFile in Directory.GetFiles(strRoot, strFilter, SearchOption.AllDirectories))
                {
                    string strName = strFile.Substring(strRoot.Length).Replace(Path.DirectorySeparatorChar, '/');
                    oArchive.CreateEntryFromFile(strFile, strName);
                }
            }
        }
    }

    /// <summary>Unpacks an archive that Compress made.</summary>
    public class Extract
    {
        /// <summary>Writes every file of the archive under strFolder, making folders as needed and replacing files there.</summary>
        public void ExtractFile(string strCabFile, string strFolder)
        {
            string strRoot = Path.GetFullPath(strFolder);
            using (ZipArchive oArchive = ZipFile.OpenRead(strCabFile))
            {
                foreach (ZipArchiveEntry oEntry in oArchive.Entries)
                {
                    string strFile = Path.Combine(strRoot, oEntry.FullName);
                    Directory.CreateDirectory(Path.GetDirectoryName(strFile));
                    if (oEntry.Name.Length > 0)
                        oEntry.ExtractToFile(strFile, true);
                }
            }
        }
    }
}
