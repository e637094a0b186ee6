using System;
using System.IO;

namespace Galtarix.KCDeploymentService
{
    /// <summary>
    /// The file work of a deployment. Folder listings give bare names. A file is in use while a
    /// program has it loaded: on this machine, while a process maps it (/proc/&lt;pid&gt;/maps),
    /// as Windows refuses to overwrite such a file.
    /// </summary>
    internal class FileSystemUtil : IDisposable
    {
        /// <summary>Copies keep their write time only to 2 seconds on FAT32.</summary>
        private static readonly TimeSpan sm_oWriteTimeTolerance = TimeSpan.FromSeconds(2);

        public void CreateDirectory(string strPath)
        {
            Directory.CreateDirectory(strPath);
        }

        public string[] GetSubDirectories(string strPath)
        {
            return Array.ConvertAll(Directory.GetDirectories(strPath), Path.GetFileName);
        }

        public string[] GetFiles(string strPath)
        {
            return Array.ConvertAll(Directory.GetFiles(strPath), Path.GetFileName);
        }

        public bool GetFileExists(string strFile)
        {
            return File.Exists(strFile);
        }

        public DateTime GetLastWriteTime(string strFile)
        {
            return File.GetLastWriteTime(strFile);
        }

        public bool SameFileDateTime(DateTime dte1, DateTime dte2)
        {
            return (dte1 - dte2).Duration() <= sm_oWriteTimeTolerance;
        }

        public void RemoveFilesInDirectory(string strPath)
        {
            foreach (string strFile in Directory.GetFiles(strPath))
            {
                File.Delete(strFile);
            }
        }

        /// <summary>Copies over an existing file; a failure gives false and its message.</summary>
        public bool CopyFile(string strSource, string strDestination, ref string strError)
        {
            try
            {
                File.Copy(strSource, strDestination, true);
                return true;
            }
            catch (Exception oException)
            {
                strError = oException.Message;
                return false;
            }
        }

        public bool IsFileInUse(string strFile)
        {
            if (!File.Exists(strFile))
            {
                return false;
            }
            string strMapped = " " + Path.GetFullPath(strFile);
            foreach (string strProcess in Directory.GetDirectories("/proc"))
            {
                try
                {
                    foreach (string strLine in File.ReadLines(Path.Combine(strProcess, "maps")))
                    {
                        if (strLine.EndsWith(strMapped, StringComparison.Ordinal))
                        {
                            return true;
                        }
                    }
                }
                catch (Exception oException)
                {
                    // A process that ended, or one of another user: nothing of it to read.
                    if (!(oException is IOException || oException is UnauthorizedAccessException))
                    {
                        throw;
                    }
                }
            }
            return false;
        }

        public string[] ReadFileByLine(string strFile)
        {
            return File.ReadAllLines(strFile);
        }

        public string ReadFile(string strFile)
        {
            return File.ReadAllText(strFile);
        }

        /// <summary>The status file holds the state's number.</summary>
        public void WriteStatus(string strFile, Customization.DeploymentState oState)
        {
            File.WriteAllText(strFile, ((int)oState).ToString());
        }

        public void Dispose()
        {
        }
    }
}
