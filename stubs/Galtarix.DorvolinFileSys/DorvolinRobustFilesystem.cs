// Stand-in for the suite's robust file system (COM class DorvolinRobustFilesystem of
// Galtarix.DorvolinFileSys), which retries file operations on the server's shares. Here the files
// are on this machine: each operation is done once (OperationNeedsRetry never asks for another
// try); a folder or file that is not there is nothing to copy or remove. 009 only makes one; 067
// keeps its scanner profiles with it. Times are in UTC.
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace Galtarix.DorvolinFileSys
{
    [ComImport, Guid("3D6A1F0E-8B7C-4E52-9C1A-6F2B0D4E7A15"), CoClass(typeof(DorvolinRobustFilesystemClass))]
    public interface DorvolinRobustFilesystem
    {
        bool FileExists(string strPath, bool bRetry);
        bool DirectoryExists(string strPath, bool bRetry);
        void CreateDirectory(string strPath);
        void CopyDirectory(string strFrom, string strTo);
        void RemoveDirectory(string strPath, bool bRecursive);
        void MoveFile(string strFrom, string strTo);
        void DeleteFile(string strPath, bool bRetry);
        void GetFiles(string strFolder, string strPattern, out string[] astrFiles);
        DateTime GetLastWriteTime(string strPath);
        string ReadFile(string strPath);
        void WriteFile(string strPath, string strText);
        void OperationStart(string strReadPath, string strWritePath);
        bool OperationNeedsRetry(bool bRetry);
    }

    public class DorvolinRobustFilesystemClass : DorvolinRobustFilesystem
    {
        public bool FileExists(string strPath, bool bRetry)
        {
            return File.Exists(strPath);
        }

        public bool DirectoryExists(string strPath, bool bRetry)
        {
            return Directory.Exists(strPath);
        }

        public void CreateDirectory(string strPath)
        {
            Directory.CreateDirectory(strPath);
        }

        /// <summary>Copies the folder with everything in it, replacing files of the same names.</summary>
        public void CopyDirectory(string strFrom, string strTo)
        {
            if (!Directory.Exists(strFrom))
                return;
            Directory.CreateDirectory(strTo);
            foreach (string strFile in Directory.GetFiles(strFrom))
                File.Copy(strFile, Path.Combine(strTo, Path.GetFileName(strFile)), true);
            foreach (string strFolder in Directory.GetDirectories(strFrom))
                CopyDirectory(strFolder, Path.Combine(strTo, Path.GetFileName(strFolder)));
        }

        public void RemoveDirectory(string strPath, bool bRecursive)
        {
            if (Directory.Exists(strPath))
                Directory.Delete(strPath, bRecursive);
        }

        public void MoveFile(string strFrom, string strTo)
        {
            File.Move(strFrom, strTo);
        }

        public void DeleteFile(string strPath, bool bRetry)
        {
            File.Delete(strPath);
        }

        public void GetFiles(string strFolder, string strPattern, out string[] astrFiles)
        {
            astrFiles = Directory.GetFiles(strFolder, strPattern);
        }

        public DateTime GetLastWriteTime(string strPath)
        {
            return Directory.Exists(strPath) ? Directory.GetLastWriteTimeUtc(strPath) : File.GetLastWriteTimeUtc(strPath);
        }

        public string ReadFile(string strPath)
        {
            return File.ReadAllText(strPath);
        }

        public void WriteFile(string strPath, string strText)
        {
            File.WriteAllText(strPath, strText);
        }

        public void OperationStart(string strReadPath, string strWritePath)
        {
        }

        public bool OperationNeedsRetry(bool bRetry)
        {
            return false;
        }
    }
}
