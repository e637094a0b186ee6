using System;
using System.Diagnostics;
using System.Collections.Generic;
using Galtarix.RENLETEC.Error;

namespace Galtarix.KCDeploymentService
{
    internal class Customization
    {
        #region Fields and constants

        private const string cm_strVersionFileName = "Version.txt";
        private const string cm_strStatusFile = "DeploymentStatus.txt";
        private const string cm_strRegistrationFile = "Registration.cmd";
        /// <summary>
        /// 25 seconds: 1000 ms × 25.
        /// </summary>
        private const int cm_nProccessTimeout = 1000 * 25;  // milliseconds
        private const int cm_nProcessExitSuccess = 0;

        private DeploymentState m_oCachedDeploymentStatus;                      // Cached runtime status of deployment.
        private string m_strKCBinFolder;                                        // Folder where Galtarix Capture binaries exists.
        private string m_strServerCustomization;                                // Server folder where customization exists.
        private string m_strLocalCustomization;                                 // Local machine folder where customization is copied.
        private string m_strDeploymentName = String.Empty;                      // Deployment name for this process.
        private string m_strVersionFile = String.Empty;                         // File containing version info.
        private string m_strVersionText = String.Empty;                         // Version information from version file.
        private string m_strRegistrationFile = String.Empty;                    // Registration file/cmd.
        private string m_strStatusFile = String.Empty;                          // Status file with file deployment status.
        private Dictionary<string, string> m_strFileList =                      // List of files to deploy.
            new Dictionary<string,string>();                                    // (Key: local source, Value: KC destination)

        #endregion

        #region DeploymentState enumeration

        /// <summary>
        /// Values are persisted as integers in the status file, so existing members must keep their
        /// numbers; new states belong at the end.
        /// </summary>
        public enum DeploymentState
        {
            NotDeployed = 0,
            Deploying,
            DeployingPendingReboot,
            Deployed,
            DeploymentFailed,
        }

        #endregion

        #region Construction

        public Customization(string strKCBinFolder, string strServerCustomizations, 
            string strLocalCustomizations, string strCustomizationName)
        {
            m_strKCBinFolder = strKCBinFolder;
            m_strServerCustomization = strServerCustomizations;
            m_strLocalCustomization = strLocalCustomizations;
            m_strDeploymentName = strCustomizationName;
        }

        #endregion

        #region Properties

        public String VersionInfo
        {
            get 
            {
                return m_strVersionText;
            }
        }

        public String Name
        {
            get
            {
                return m_strDeploymentName;
            }
        }

        public DeploymentState Status
        {
            get 
            {
                return m_oCachedDeploymentStatus;
            }
        }

        /// <summary>
        /// If there are deployment files and a version file, then we know there is
        /// a need for deployment, regardless of their contents.
        /// </summary>
        public bool NeedsDeployment
        {
            get 
            {
                // Deployment needs the version file to have been found on the share and copied,
                // plus at least one file to copy or a registration script. PreventDeployment and
                // the startup-scan bail-out clear these fields, which makes this false.
                if (!String.IsNullOrEmpty(m_strVersionFile))
                {
                    if (m_strFileList.Count > 0 || !String.IsNullOrEmpty(m_strRegistrationFile))
                    {
                        return true;
                    }
                }

                return false;
            }
        }

        /// <summary>
        /// Returns the collection of files that will be deployed.
        /// </summary>
        public Dictionary<string, string> CustomizationFiles
        {
            get
            {
                return m_strFileList;
            }
        }

        #endregion

        #region Get Local Data

        /// <summary>
        /// Consult with deployment folder for specific name.
        /// </summary>
        public void GetCustomizationData(bool bIsStartupScan)
        {
            try
            {
                m_strStatusFile = System.IO.Path.Combine(m_strLocalCustomization, cm_strStatusFile);
                String strServerVersionFile = System.IO.Path.Combine(m_strServerCustomization, cm_strVersionFileName);
                String strLocalVersionFile = System.IO.Path.Combine(m_strLocalCustomization, cm_strVersionFileName);

                using (FileSystemUtil fsu = new FileSystemUtil())
                {
                    // Check to see if the server version file exists.
                    bool bServerVersionExists = fsu.GetFileExists(strServerVersionFile);
                    bool bLocalVersionExists = fsu.GetFileExists(strLocalVersionFile);
                    bool bForceNewDeployment = false;
                    if (!bServerVersionExists)
                    {
                        // No server version file, nothing to do.
                        return;
                    }

                    // Check for version existance. If local version file doesn't exist, then
                    // we consider that a new deployment.
                    else if (bServerVersionExists && !bLocalVersionExists)
                    {
                        // Set flag to force new deployment.
                        bForceNewDeployment = true;

                        // Read version info for customization display.
                        m_strVersionText = ReadVersionFile(strServerVersionFile);
                    }

                    // Server version file exists, compare local folder type.
                    else if (bServerVersionExists)
                    {
                        if (bLocalVersionExists)
                        {
                            // Read version info for customization display.
                            m_strVersionText = ReadVersionFile(strServerVersionFile);

                            // Compare file datestimes in bi-directions since we can't
                            // use greater than or less than since there is a 2 second
                            // resolution when copying to FAT32.
                            DateTime dteLastWriteServerFile = fsu.GetLastWriteTime(strServerVersionFile);
                            DateTime dteLastWriteLocalFile = fsu.GetLastWriteTime(strLocalVersionFile);
                            // Equality is checked with a tolerance instead of greater or less
                            // than, because FAT32 stores write times with 2 second resolution and
                            // a copied file can differ slightly from its source.
                            if (fsu.SameFileDateTime(dteLastWriteLocalFile, dteLastWriteServerFile) == true)
                            {
                                // Same file datestamp, so we started here before. It could be that we're
                                // waiting for a reboot, or we've already deployed.
                                GetDeploymentStatusFromFile();

                                // Check deployment state here, if it is anything other than Deployed then
                                // this is not a deployment class that we can ignore.
                                if (m_oCachedDeploymentStatus == DeploymentState.Deployed)
                                {
                                    return;
                                }
                                else if (m_oCachedDeploymentStatus == DeploymentState.DeployingPendingReboot)
                                {
                                    // If current session then don't bother, but after reboot we need to
                                    // make sure files are copied.
                                    bForceNewDeployment = false;
                                }
                                else
                                {
                                    bForceNewDeployment = true;
                                }
                            }
                            else
                            {
                                // Different datestamps, the deployment folder is newer than the local folder,
                                // so redeploy the local folder.
                                bForceNewDeployment = true;
                            }
                        }
                    }

                    // If we're checking for an existing deployment run from the service, we want to
                    // do the following:
                    // 1) Only continue if a deployment failed or we're waiting for a reboot.
                    // 2) Otherwise not register the customization or place its files in the
                    //    file list of customization files.
                    if (bIsStartupScan)
                    {
                        // This reads the status again even when it was read above, because the
                        // branch for a missing local version file never reads it.
                        GetDeploymentStatusFromFile();
                        // A startup scan only resumes deployments that failed or are waiting for a
                        // reboot. Clearing the file list, registration file and version file here
                        // makes NeedsDeployment return false for everything else.
                        if (m_oCachedDeploymentStatus != DeploymentState.DeploymentFailed &&
                            m_oCachedDeploymentStatus != DeploymentState.DeployingPendingReboot)
                        {
                            // Bail out, this is not a deployment that we should touch.
                            m_strFileList.Clear();
                            m_strRegistrationFile = String.Empty;
                            m_strVersionFile = String.Empty;
                            return;
                        }
                    }

                    // Create the local deployment folder.
                    fsu.CreateDirectory(m_strLocalCustomization);

                    // Copy files from source folder to local folder. (Files are not copied directly to the 
                    // deployment folder because we need to keep the version.txt in a different location.
                    // Otherwise we wouldn't know if we deployed or not. We need to be able to detect version
                    // changes.)
                    String[] strArrayCustomizationFiles = fsu.GetFiles(m_strServerCustomization);
                    String strNewFileSourceName;
                    String strNewFileDestinationName;
                    String strNewFileKCName;
                    String strAnswer;

                    // If new deployment, remove all files in local work folder to make sure they get overwritten.
                    if (bForceNewDeployment)
                    {
                        // Clearing the folder makes the existence check below copy every file, so
                        // stale or partial files from an earlier version are not kept.
                        fsu.RemoveFilesInDirectory(m_strLocalCustomization);
                    }

                    // Now copy all the files from the deployment folder to the local folder. Special
                    // deployment files are kept out of the list of files to deploy.
                    foreach (String strServerFile in strArrayCustomizationFiles)
                    {
                        strNewFileSourceName = System.IO.Path.Combine(m_strServerCustomization, strServerFile);
                        strNewFileDestinationName = System.IO.Path.Combine(m_strLocalCustomization, strServerFile);

                        // Check exist to only copy new files.
                        if (bForceNewDeployment || !fsu.GetFileExists(strNewFileDestinationName))
                        {
                            strAnswer = String.Empty;
                            if (!fsu.CopyFile(strNewFileSourceName, strNewFileDestinationName, ref strAnswer))
                            {
                                // Leave a status file indicating we couldn't copy. This status file
                                // can be interpreted by the scanning routine during startup.
                                PreventDeployment();

                                // Throw an exception to log an error that we couldn't copy a file.
                                throw new KCDeployCopyFileException(strNewFileSourceName, strNewFileDestinationName, strAnswer);
                            }
                        }

                        // Check for special Deployment files, include the rest in the file list.
                        if (strServerFile.Equals(cm_strVersionFileName, StringComparison.OrdinalIgnoreCase))
                        {
                            // This is a version file, read immediately.
                            SetVersionInfo(strNewFileDestinationName);
                            m_strVersionFile = strNewFileDestinationName;
                        }
                        else if (strServerFile.Equals(cm_strRegistrationFile, StringComparison.OrdinalIgnoreCase))
                        {
                            // This is the registration file that gets executed.
                            m_strRegistrationFile = strNewFileDestinationName;
                        }
                        else if (strServerFile.Equals(cm_strStatusFile, StringComparison.OrdinalIgnoreCase))
                        {
                            // We found a status file, so we're deploying again, but since the customization
                            // file doesn't include it, make it so we can track our prior process.
                            m_strStatusFile = strNewFileDestinationName;
                        }
                        else
                        {
                            strNewFileKCName = System.IO.Path.Combine(m_strKCBinFolder, strServerFile);
                            // Dictionary.Add throws on a duplicate key. The list is only cleared
                            // on the startup-scan bail-out and in PreventDeployment, so calling
                            // this method twice on the same instance throws. The outer catch then
                            // marks the deployment failed.
                            m_strFileList.Add(strNewFileDestinationName, strNewFileKCName);
                        }
                    }

                    // If a deployment is indicated, reset deployment to not deployed so we can track the
                    // deployment progress.
                    if (bForceNewDeployment)
                    {
                        // Reset to NotDeployed only after the copy loop finishes, so a copy
                        // failure leaves DeploymentFailed in the status file instead.
                        SetDeploymentStatus(DeploymentState.NotDeployed);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure marks the deployment failed and clears the lists, so a later startup
                // scan sees DeploymentFailed and retries.
                LogUtility.LogCaptureError(ex);
                
                // Leave a status file indicating we couldn't copy. This status file
                // can be interpreted by the scanning routine during startup.
                PreventDeployment();

                // This is one of our own, so don't trap it.
                if (ex is KCDeployServiceException)
                {
                    throw;
                }

                // Trap 'real' exceptions and doctor some information.
                throw new KCDeployServiceException(KCDeployExceptionEnum.CopyFilesLocallyError,
                    DorvolinResourceManager.ReplaceProductTokens(KCDeployRes.CopyFilesLocallyError), ex.ToString());
            }
        }

        #endregion

        #region Are Deployment Files In Use?

        /// <summary>
        /// Checks whether any of the destination files is currently in use.
        /// </summary>
        public bool GetAreFilesInUse()
        {
            using (FileSystemUtil fsu = new FileSystemUtil())
            {
                // Walk files to detect file name.
                foreach (KeyValuePair<string, string> filePair in m_strFileList)
                {
                    string strFileName = filePair.Value;
                    try
                    {
                        if (fsu.IsFileInUse(strFileName))
                        {
                            return true;
                        }
                    }
                    catch (Exception ex)
                    {
                        throw new KCDeployDetectInUseFilesException(strFileName, ex);
                    }
                }
            }

            // No files in use.
            return false;
        }

        #endregion

        #region Deploy

        /// <summary>
        /// Deploy customization if files are not in use and copy to the bin folder.
        /// </summary>
        public bool Deploy()
        {
            try
            {
                // Set deploying status. This allows a deployment to continue in the event of the
                // KCDeployment tray process being terminated.
                SetDeploymentStatus(DeploymentState.Deploying);

                // If files are in use, we can't deploy now but we are "Deploying Pending Reboot".
                if (GetAreFilesInUse())
                {
                    SetDeploymentStatus(DeploymentState.DeployingPendingReboot);
                    return false;
                }

                // Deploy files from our local working folder to the KC bin folder.
                DeployCustomizationFiles();

                // Execute a registration batch file, allows for server site needs during registration.
                RegisterCustomization();

                // Deployment was successful.
                SetDeploymentStatus(DeploymentState.Deployed);

                // Deployment complete, return true that there were no files in use and we completed.
                return true;
            }
            catch (Exception )
            {
                SetDeploymentStatus(DeploymentState.DeploymentFailed);
                throw;
            }
        }

        /// <summary>
        /// Leaves an informational file in the local installation folder indicating
        /// there was a problem and the deployment should not touch it.
        /// </summary>
        private void PreventDeployment()
        {
            // Leave a status file indicating we couldn't copy. This status file
            // can be interpreted by the scanning routine during startup.
            SetDeploymentStatus(DeploymentState.DeploymentFailed);

            // Prevent registration.
            m_strFileList.Clear();
            m_strRegistrationFile = String.Empty;
            m_strVersionFile = String.Empty;   
        }

        #endregion

        #region Version File

        private void SetVersionInfo(string strVersionFile)
        {
            // Read version info for customization display.
            m_strVersionText = ReadVersionFile(strVersionFile);
        }

        private string ReadVersionFile(string strVersionFile)
        {
            string strVersionInfo = String.Empty;

            using (FileSystemUtil fsu = new FileSystemUtil())
            {
                string[] strInfo = fsu.ReadFileByLine(strVersionFile);
                if (strInfo.Length > 0)
                {
                    strVersionInfo = strInfo[0];
                }
            }

            // Only the first line of the version file is used; an empty file gives an empty
            // string.
            return strVersionInfo ?? String.Empty;
        }

        #endregion

        #region Deployment Status

        /// <summary>
        /// Set deployment status to file and our internal status cache. The status
        /// file is only written when its location is known.
        /// </summary>
        private void SetDeploymentStatus(DeploymentState oStatus)
        {
            // Write status file if there is folder (only in local folder, not remote).
            if (!String.IsNullOrEmpty(m_strStatusFile))
            {
                using (FileSystemUtil fsu = new FileSystemUtil())
                {
                    fsu.WriteStatus(m_strStatusFile, oStatus);
                }
            }

            // Always keep status cache as well.
            m_oCachedDeploymentStatus = oStatus;
        }

        /// <summary>
        /// Read deployment status from file into the internal cache.
        /// </summary>
        private DeploymentState GetDeploymentStatusFromFile()
        {
            using (FileSystemUtil fsu = new FileSystemUtil())
            {
                // Initialize cache as non-deployed.
                m_oCachedDeploymentStatus = DeploymentState.NotDeployed;

                try
                {
                    // Read status file if it exists.
                    if (fsu.GetFileExists(m_strStatusFile))
                    {
                        // Convert string to enum.
                        int nEnumDeploymentState;
                        String strStatus = fsu.ReadFile(m_strStatusFile);
                        // The status file holds the enum as an integer, so reordering or
                        // renumbering DeploymentState members changes how existing status files on
                        // workstations are read. Text that does not parse leaves the state
                        // NotDeployed; a number outside the enum is cast through unchecked and
                        // matches none of the named states.
                        if (Int32.TryParse(strStatus, out nEnumDeploymentState))
                        {
                            m_oCachedDeploymentStatus = (DeploymentState)(nEnumDeploymentState);
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Status cannot be determined, keep it as not deployed.
                    LogUtility.LogCaptureError(ex);
                }
            }

            return m_oCachedDeploymentStatus;
        }

        #endregion

        #region Deployment Procedures

        /// <summary>
        /// Deploy customization files from the local working folder to the KC bin folder.
        /// </summary>
        private void DeployCustomizationFiles()
        {
            using (FileSystemUtil fsu = new FileSystemUtil())
            {
                string strLocationFile, strDestinationFile, strCopyError;
                foreach (KeyValuePair<string, string> filePair in m_strFileList)
                {
                    strLocationFile = filePair.Key;
                    strDestinationFile = filePair.Value;

                    // Copy the files.
                    strCopyError = String.Empty;
                    if (!fsu.CopyFile(strLocationFile, strDestinationFile, ref strCopyError))
                    {
                        // Report the files that could not be copied along with the copy error.
                        throw new KCDeployCopyFileException(strLocationFile, strDestinationFile, strCopyError);
                    }
                }
            }
        }

        /// <summary>
        /// Execute supplied registration file/cmd file.
        /// </summary>
        private void RegisterCustomization()
        {
            try
            {
                // Use the registration file if supplied.
                using (FileSystemUtil fsu = new FileSystemUtil())
                {
                    // An empty registration path is passed to the existence check here; the script
                    // runs only when that check reports the file as present.
                    if (fsu.GetFileExists(m_strRegistrationFile))
                    {
                        Process proc = new Process();
                        proc.StartInfo.FileName = m_strRegistrationFile;
                        proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                        proc.StartInfo.Arguments = "";
                        proc.Start();
                        // The script gets 25 seconds. On timeout an exception is thrown without
                        // stopping the script, so it may keep running.
                        if (!proc.WaitForExit(cm_nProccessTimeout))
                        {
                            throw new KCDeployServiceException(KCDeployExceptionEnum.RegistrationTimeoutError,
                                KCDeployRes.RegistrationTimeout);
                        }
                        int nExitCode = proc.ExitCode;
                        // Any exit code other than 0 counts as a failed registration, and Deploy
                        // then records DeploymentFailed.
                        if (nExitCode != cm_nProcessExitSuccess)
                        {
                            throw new KCDeployServiceException(KCDeployExceptionEnum.RegistrationScriptError, 
                                KCDeployRes.RegistrationScriptError, nExitCode);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // This is one of our own, so don't trap it.
                if (ex is KCDeployServiceException)
                {
                    throw;
                }

                // 'Real' exceptions thrown from process or filesystem are trapped with knowledge.
                throw new KCDeployServiceException(KCDeployExceptionEnum.RegistrationProcessError,
                    DorvolinResourceManager.ReplaceProductTokens(KCDeployRes.RegistrationProcessError), ex.ToString());
            }
        }

        #endregion
    }

    /// <summary>
    /// The numbers are fixed error codes; keep existing values unchanged when adding members.
    /// </summary>
    public enum KCDeployExceptionEnum
    {
        // General unexpected error.
        UnexpectedError = 1000,

        // Copy files global and local errors.
        CopyFilesError = 1001,
        CopyFilesLocallyError = 1002,

        // Missing registry key, from FileSystemUtil.
        MissingRegKeyError = 1003,

        // Registration timeouts and general errors.
        RegistrationTimeoutError = 1004,
        RegistrationScriptError = 1005,
        RegistrationProcessError = 1006,

        // Detected files in use than deployment would attempt to overwrite.
        DetectFilesInUseError = 1007,
    }
}
