using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.IO;
using System.Text;
using System.Diagnostics;
using Microsoft.Win32;
using System.Xml;
using System.Xml.Serialization;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Interop;
using Galtarix.RENLETEC.Log;
using Galtarix.IKdoLib;
using Galtarix.DorvolinFileSys;
using Galtarix.AC_RENLETEC;
using Galtarix.VrsInfo;

namespace Galtarix.AscentCapture.ScanSource
{
	/// <summary>
	/// Summary description for ScanSource.
	/// </summary>
	[Guid("4E16FA6D-1C34-4ba3-A739-1A8E32BBC578")]
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.None)]
	public partial class ScanSource : IScanSource, IDisposable
	{
        // Static data specific to this module
        private static string sm_strAscentServerFiles;
        private static string sm_strAscentLocalFiles;

        // Instance data specific to this module
        private IKdoDatabase m_oDatabase = null;
        private IKdoSemaphore m_oSharedFolderLock = null;
        private string m_strLocalProfileParentFolder;
        private string m_strSharedProfileParentFolder;
        private string m_strSourceName;
        private string m_strFSSourceName;
        private string m_strProfileName;
        private string m_strLocalProfilePath;
        private string m_strSharedProfilePath;
        private string m_strSharedProfileXML;
        private static readonly string cm_strScanProfileExt = ".ini";
        private static readonly string cm_strVRSProfileExt = ".cps";
        private static readonly string cm_strLocalFolderName = "ScannerProfiles";
        private static readonly string cm_strSharedFolderName = "SharedScannerProfiles";
        private static readonly string cm_strSharedXMLFileName = "SharedProfileMod.xml";
        private static readonly string cm_strUpdateExt = ".update";
        private static readonly string cm_strSaveExt = ".save";
        private static readonly string cm_strLocalExt = ".local";
        private static readonly string cm_strSyncExt = ".sync";
        private static readonly string cm_strStateFile = "state.txt";
        private bool m_bSourceIsModified;
        private bool m_bSourceProfilesAreShared;
        private string m_strLocalProfilePathShort;
        private bool m_bSharedProfilesExist;
        private Galtarix.VrsInfo.ProfNotifyClass m_oVRSProfNotify = null;
        private string m_strVRSBinaryPath;
        private bool m_bVRSFullyCompatible;
        private bool m_bVRSPartiallyCompatible;
        private bool m_bAlreadyDisposed = false;

        // Module Data
        private static bool sm_bRegistryDataInitialized = false;
        private static object sm_oDataLock = new object();
        private object m_oLockObject = new object();

        [System.Runtime.InteropServices.DllImport("kernel32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto)]
        public static extern int GetShortPathName([MarshalAs(UnmanagedType.LPTStr)] string path, 
            [MarshalAs(UnmanagedType.LPTStr)] StringBuilder shortPath, int shortPathLength);
        
        #region Properties 

        /// <summary>
        /// Gets/Sets name of this scan source 
        /// </summary>
        public string SourceName
        {
            get
            {
                return m_strSourceName;
            }
            // Setting the source recomputes every path and sync state, and clears ProfileName. Set
            // SourceName before ProfileName.
            set
            {
                m_strSourceName = (value == null) ? "" : value.Trim();
                SourceChanged();
            }
        }
        
        /// <summary>
        /// Gets/Sets name of the current scanning profile for this source
        /// </summary>
        public string ProfileName
        {
            get
            {
                return m_strProfileName;
            }
            set
            {
                // The name is stored in its file-system-safe form. The dialogs convert it back
                // with OriginalName for display.
                m_strProfileName = (value == null) ? "" : FileNameConverter.ValidName(value.Trim());
                ProfileChanged();
            }
        }
        
        /// <summary>
        /// Return the fully qualified path for the curent scan profile settings file 
        /// </summary>
        public string ScanProfilePath
        {
            get 
            {
                if( !string.IsNullOrEmpty( ProfileName ) )
                {
                    string strFQProfilePath = "";

                    try
                    {
                        strFQProfilePath = Path.Combine( m_strLocalProfilePathShort, ProfileName + cm_strScanProfileExt );
                    }
                    catch(System.ArgumentException)
                    {
                        // Do nothing.
                    }

                    return strFQProfilePath;
                }
                else
                {
                    return "";
                }

            }
        }
        
        /// <summary>
        /// Return the fully qualified path for the curent VRS scan profile settings file 
        /// </summary>
        public string VRSProfilePath
        {
            get 
            {
                if( !string.IsNullOrEmpty( ProfileName ) )
                {
                    return Path.Combine( m_strLocalProfilePathShort, ProfileName + cm_strVRSProfileExt );
                }
                else
                {
                    return "";
                }
            }
        }

        /// <summary>
        /// Returns true if there are profiles that have not been stored shared 
        /// </summary>
        public bool SourceIsModified
        {
            get
            {
                return m_bSourceIsModified;
            }
            set
            {
                m_bSourceIsModified = value;
            }
        }

        /// <summary>
        /// Returns true if the profiles are stored shared 
        /// </summary>
        public bool SourceProfilesAreShared
        {
            get
            {
                return m_bSourceProfilesAreShared;
            }
        }

        #endregion

        #region Constructor Finalize and Dispose

        /// <summary>
        /// Constructor
        /// </summary>
        public ScanSource()
        {
            InitRegistryData();
            m_strLocalProfileParentFolder = Path.Combine( sm_strAscentLocalFiles, cm_strLocalFolderName );
            // The local and shared profile roots depend on the static paths, which
            // InitRegistryData must set first.
            m_strSharedProfileParentFolder = Path.Combine( sm_strAscentServerFiles, cm_strSharedFolderName );

            m_strSharedProfileXML = Path.Combine( m_strSharedProfileParentFolder, cm_strSharedXMLFileName );
        }

        /// <summary>
        /// Finalizer
        /// </summary>
        ~ScanSource()
        {
            Dispose( false );
        }

        /// <summary>
        /// Public entry point to do cleanup and release resources
        /// </summary>
        public void Dispose()
        {
            Dispose( true );
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Cleanup and release resources
        /// </summary>
        /// <param name="bIsDisposing">
        /// True if called from Dispose( void ), meaning that the plugin is being Disposed. 
        /// This is where it will also free any managed objects.
        /// False if called from the finalizer, meaning that the plugin is
        /// being finalized by the garbage collector. Only managed objects
        /// will get freed.
        /// </param>
        protected virtual void Dispose( bool bIsDisposing )
        {
            // Cleanup runs at most once. Errors from each step are logged and do not stop the next
            // step. The same steps run from Dispose and from the finalizer.
            if( m_bAlreadyDisposed )
            {
                return;
            }

            try
            {
                RelinquishSharedLock();
            }
            catch ( System.Exception oEx )
            {
                LogMessage( oEx.Message, 0, 0 );
            }

            try
            {
                DisconnectVRSProfileNotify();
            }
            catch ( System.Exception oEx )
            {
                LogMessage( oEx.Message, 0, 0 );
            }

            m_bAlreadyDisposed = true;
        }

        #endregion 


        /// <summary>
        /// Display a modal dialog box allowing the user to select a scan source
        /// </summary>
        /// <returns>Returns true if user selected a new scan source and false if not</returns>
        public bool ShowAddScannerDialog()
        {
            DialogResult eRes = DialogResult.Cancel;
            bool bAddWorked = false;

            try
            {
                Assembly vrsScannerUIDll = GetConfigureScannerAssembly();

                if( null != vrsScannerUIDll )
                {
                    object configureScanner = vrsScannerUIDll.CreateInstance( "ScannerConfigUI.ConfigureScanner" );
                    if( null != configureScanner ) 
                    {
                        Type t = configureScanner.GetType();
                        if( null != t )
                        {
                            // Sets the RunFromAscent property to true on the scanner UI object
                            // before it is shown.
                            t.InvokeMember( "RunFromAscent",
                                            BindingFlags.SetProperty |
                                            BindingFlags.DeclaredOnly |
                                            BindingFlags.Instance |
                                            BindingFlags.Public |
                                            BindingFlags.NonPublic,
                                            null, configureScanner, new object[] { true } );

                            Form scannerForm = configureScanner as Form;
                            using (scannerForm)
                            {
                                eRes = scannerForm.ShowDialog();
                                bAddWorked = true;
                            }
                        }
                    }							
                }
            }
            catch( System.Exception oEx )
            {
                LogMessage( oEx.Message, 0, 0 );
            }

            // The error box appears when the scanner UI could not be created or shown. A dialog
            // the user cancels gives false with no message.
            if (!bAddWorked)
            {
                MessageBox.Show( ScanSourceResources.ShowAddScannerError, 
                                ScanSourceResources.ShowAddScannerErrorTitle,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error );
            }

            if( DialogResult.OK != eRes )
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Display a modal dialog box for selecting a profile to load from local files
        /// </summary>
        /// <returns>Returns true if user selected a new profile and false if not</returns>
        public bool ShowLoadProfileDialog()
        {
            bool bProfileSelected = false;

            using( ProfileMgrForm profMgrUI = new ProfileMgrForm() )
            {
                profMgrUI.CurrentSource = m_strSourceName;
                profMgrUI.ProfileFolder = m_strLocalProfilePath;
                profMgrUI.SelectedProfile = FileNameConverter.OriginalName( ProfileName );
                DialogResult eRes = profMgrUI.ShowLoadDialog();

                if( DialogResult.OK == eRes )
                {
                    ProfileName = profMgrUI.SelectedProfile;
                    bProfileSelected = true;
                }
            }

            return bProfileSelected;
        }


        /// <summary>
        /// Display a modal dialog box for saving the currently selected profile
        /// </summary>
        /// <returns>Returns true if user saved a new profile and false if not</returns>
        public bool ShowSaveProfileDialog()
        {
            bool bProfileSelected = false;

            using( ProfileMgrForm profMgrUI = new ProfileMgrForm() )
            {
                profMgrUI.CurrentSource = m_strSourceName;
                profMgrUI.ProfileFolder = m_strLocalProfilePath;
                profMgrUI.SelectedProfile = FileNameConverter.OriginalName( ProfileName );
                DialogResult eRes = profMgrUI.ShowSaveDialog();

                // The marker is set before ProfileName is assigned. SaveVRSProfile runs after the
                // assignment because it builds its path from ProfileName.
                if( DialogResult.OK == eRes )
                {
                    SetUsingLocalProfiles( true, DateTime.Now );
                    ProfileName = profMgrUI.SelectedProfile;
                    SaveVRSProfile();

                    bProfileSelected = true;
                }
            }

            return bProfileSelected;
        }

        /// <summary>
        /// Display a modal dialog box for deleting a selected profile name
        /// </summary>
        /// <returns>Returns true if user deleted the profile from local storage and false if not</returns>
        public bool ShowDeleteProfileDialog()
        {
            bool bProfileWorked = false;

            using( ProfileMgrForm profMgrUI = new ProfileMgrForm() )
            {
                profMgrUI.CurrentSource = m_strSourceName;
                profMgrUI.ProfileFolder = m_strLocalProfilePath;
                profMgrUI.SelectedProfile = FileNameConverter.OriginalName(ProfileName);
                DialogResult eRes = profMgrUI.ShowDeleteDialog();

                if( DialogResult.OK == eRes )
                {
                    // Converted to the stored form so that the comparison with ProfileName below
                    // matches. Deleting the current profile clears the selection.
                    string strProfileNameToDelete = FileNameConverter.ValidName(profMgrUI.SelectedProfile);
                    if( DeleteSelectedProfile( strProfileNameToDelete ) )
                    {
                        SetUsingLocalProfiles( true, DateTime.Now );

                        if( ProfileName.Equals( strProfileNameToDelete ) )
                        {
                            ProfileName = "";
                        }

                        bProfileWorked = true;
                    }
                    else
                    {
                        bProfileWorked = false;
                    }
                }
            }

            return bProfileWorked;
        }

        /// <summary>
        /// Set profiles to shared mode
        /// </summary>
        /// <returns>Returns true if local profiles saved successfully to shared and false if not</returns>
        public bool SaveProfilesAsShared()
        {
            // A source already in shared mode has nothing to publish.
            if( true == SourceProfilesAreShared )
            {
                return true;
            }

            bool bProfileWorked = false;

            try
            {
                DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                using( new ComDisposer(oRobustFS) )
                {
                    // If the lock cannot be taken, the method does nothing and returns false. It
                    // does not throw.
                    if( true == SeizeSharedLock() )
                    {
                        try
                        {
                            string strPendingFolder = m_strSharedProfilePath + cm_strUpdateExt;

                            // Synchronize shared and XML lists
                            CheckSharedFolderIntegrity();

                            // Copy local profile path to shared with new file date for IKFxRobustFilesystem
                            // ie. make sure the profile folder message gets sent to the cloud
                            SharedProfileFolders oSharedFolders = null;
                            DeserializeSharedProfileXML( m_strSharedProfileXML, ref oSharedFolders );
                            CopyProfileFolder( m_strLocalProfilePath, strPendingFolder, m_strFSSourceName );
                            DateTime dtProfileMod = oRobustFS.GetLastWriteTime( strPendingFolder );
                            oSharedFolders.SetDateTime( m_strSharedProfilePath, dtProfileMod );

                            // Save updated XML list to temp file
                            SerializeSharedProfileXML( m_strSharedProfileXML + cm_strUpdateExt, oSharedFolders );

                            // Sequence rename folders (Save = alt previous, Update = new formerly local)
                            // If power fails in crash recovery removes save and update if xml standard are there
                            RenameProfileFolder( m_strSharedProfilePath, m_strSharedProfilePath + cm_strSaveExt );
                            RenameProfileFolder( strPendingFolder, m_strSharedProfilePath );
                            oRobustFS.RemoveDirectory( m_strSharedProfilePath + cm_strSaveExt, true );

                            // Sequence remove xml list
                            // If power fails in crash recovery removes xml list if save and update are there
                            oRobustFS.MoveFile( m_strSharedProfileXML, m_strSharedProfileXML + cm_strSaveExt );
                            oRobustFS.MoveFile( m_strSharedProfileXML + cm_strUpdateExt, m_strSharedProfileXML );
                            oRobustFS.DeleteFile( m_strSharedProfileXML + cm_strSaveExt, true );

                            m_bSharedProfilesExist = true;

                            // The local copy now matches what was just published, so the source
                            // switches to the .sync marker stamped with that same date. This keeps
                            // the next LocalProfilesNeedUpdating check from copying it straight
                            // back.
                            SetUsingLocalProfiles( false, dtProfileMod );

                            bProfileWorked = true;
                        }
                        catch (System.Exception oEx)
                        {
                            LogMessage( oEx.Message, 0, 0 );
                            throw;
                        }
                        finally
                        {
                            RelinquishSharedLock();
                        }
                    }
                }
            }
            catch (System.Exception oEx)
            {
                LogMessage( oEx.Message, 0, 0 );
                throw;
            }

            return bProfileWorked;
        }

        /// <summary>
        /// Revert to shared profiles updating local profiles
        /// </summary>
        /// <returns>Returns true if local profiles are successfully reverted to shared and false if not</returns>
        public bool RevertToSharedProfiles()
        {
            bool bProfileWorked = false;

            try
            {
                UpdateLocalFromShared( true );

                bProfileWorked = true;
            }
            catch (System.Exception oEx)
            {
                LogMessage( oEx.Message, 0, 0 );
                throw;
            }
            return bProfileWorked;
        }
        
        /// <summary>
        /// Updates local profiles from remote server
        /// </summary>
        /// <returns>True if local profiles updated and false if not</returns>
        public bool UpdateFromRemote( string strUploadFolder )
        {
            bool bProfileWorked = false;

            try
            {
                DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                using( new ComDisposer(oRobustFS) )
                {
                    if( true == SeizeSharedLock() )
                    {
                        try
                        {
                            // Synchronize client profile folders and xml
                            CheckSharedFolderIntegrity();

                            // Path to server xml scanner profile list.
                            string strUploadXML = Path.Combine( strUploadFolder, cm_strSharedXMLFileName );

                            // A missing upload XML means there is nothing to apply, and the method
                            // returns without changes.
                            if( oRobustFS.FileExists( strUploadXML, false ) ) // If it doesn't exist uploader is disconnected
                            {
                                // Deserialize server xml scanner profile list
                                SharedProfileFolders oUploadFolders = null;
                                DeserializeSharedProfileXML( strUploadXML, ref oUploadFolders );

                                // Deserialize client xml scanner profile list
                                SharedProfileFolders oSharedFolders = null;
                                DeserializeSharedProfileXML( m_strSharedProfileXML, ref oSharedFolders );

                                // An upload entry is applied only when its folder exists in the
                                // upload area. It must also be absent from the local list or more
                                // than one second newer than the local entry. The upload entry's
                                // own date is stored, not the time of the copy, so the dates on
                                // both sides stay equal.
                                foreach( SharedFolderElement oProfile in oUploadFolders.FolderElements )
                                {
                                    // Determine if update is needed
                                    bool bProfileUpdate = false;
                                    DateTime dtUploadFolder = oUploadFolders.GetDateTime( oProfile.Name );
                                    // Only the last path segment of the entry is used. Names
                                    // listed from another machine's path map onto this machine's
                                    // shared parent.
                                    string strFolderName = Path.GetFileName( oProfile.Name );
                                    string strUploadProfilePath = Path.Combine( strUploadFolder, strFolderName );
                                    string strSharedProfilePath = Path.Combine( m_strSharedProfileParentFolder, strFolderName );

                                    // Update profiles if local profile doesn't exist or is older than cloud profile
                                    if( oRobustFS.DirectoryExists( strUploadProfilePath, false ) )
                                    {
                                        if( oSharedFolders.Exists( strSharedProfilePath ) )
                                        {
                                            DateTime dtLocalFolder = oSharedFolders.GetDateTime( strSharedProfilePath );
                                            if( DateTimeCompareWithBuffer( dtUploadFolder, dtLocalFolder ) > 0 )
                                            {
                                                bProfileUpdate = true;
                                            }
                                        }
                                        else
                                        {
                                            bProfileUpdate = true;
                                        }
                                    }

                                    // Do profile update
                                    if( true == bProfileUpdate )
                                    {
                                        // Sequence profile folder copy: copy, monitor date, remove old, rename new
                                        string strTempFolderPath = strSharedProfilePath + cm_strUpdateExt;
                                        CopyProfileFolder( strUploadProfilePath, strTempFolderPath, strFolderName );
                                        oSharedFolders.SetDateTime( strSharedProfilePath, dtUploadFolder );
                                        SerializeSharedProfileXML( m_strSharedProfileXML + cm_strUpdateExt, oSharedFolders ); 

                                        // Sequence rename folders (Save = alt previous, Update = new formerly local)
                                        // If power fails in crash recovery removes save and update if xml standard are there
                                        RenameProfileFolder( strSharedProfilePath, strSharedProfilePath + cm_strSaveExt );
                                        RenameProfileFolder( strTempFolderPath, strSharedProfilePath );
                                        oRobustFS.RemoveDirectory( strSharedProfilePath + cm_strSaveExt, true );

                                        // Sequence remove xml list
                                        // If power fails in crash recovery removes xml list if save and update are there
                                        oRobustFS.MoveFile( m_strSharedProfileXML, m_strSharedProfileXML + cm_strSaveExt );
                                        oRobustFS.MoveFile( m_strSharedProfileXML + cm_strUpdateExt, m_strSharedProfileXML );
                                        oRobustFS.DeleteFile( m_strSharedProfileXML + cm_strSaveExt, true );
                                        bProfileWorked = true;
                                    }
                                }
                            }
                        }
                        catch (System.Exception oEx)
                        {
                            LogMessage( oEx.Message, 0, 0 );
                            throw;
                        }
                        finally
                        {
                            RelinquishSharedLock();
                        }
                    }
                }
            }
            catch (System.Exception oEx)
            {
                LogMessage( oEx.Message, 0, 0 );
                throw;
            }

            return bProfileWorked;
        }

        /// <summary>
        /// Check to see if valid profile file exists on disk before trying to use it
        /// </summary>
        /// <returns>True if profile exists and false if not</returns>
        public bool ValidProfileFileExists( )
        {
            bool bReturn = false;

            string strProfilePath = ScanProfilePath;

            if( File.Exists( strProfilePath) )
            {
                bReturn = true;
            }

            return bReturn;
        }

        /// <summary>
        /// Check to see if specified scan source has local profiles, signalling broken synchro
        /// </summary>
        /// <returns>True if profile sync needs updating and false if not</returns>
        public bool SpecifiedSourceIsModified( string strSourceName )
        {
            bool bReturn = false;

            // Checks only for the .local marker of the named source, without changing any state of
            // this instance. A null or empty name gives false.
            if( null != strSourceName && strSourceName.Length > 0 )
            {
                string strFSSourceName = FileNameConverter.ValidName( strSourceName );
                string strLocalSourcePath = Path.Combine( m_strLocalProfileParentFolder, strFSSourceName );
                string strUseLocalPath = Path.Combine( strLocalSourcePath, strFSSourceName + cm_strLocalExt );

                DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                using( new ComDisposer(oRobustFS) )
                {
                    if( true == oRobustFS.FileExists( strUseLocalPath, false ) )
                    {
                        bReturn = true;
                    }
                }
            }

            return bReturn;
        }

        /// <summary>
        /// Check to see if the current scan source has shared profiles
        /// </summary>
        /// <returns>True if shared profiles exist and false if not</returns>
        public bool SharedProfilesExist()
        {
            return m_bSharedProfilesExist;
        }

        /// <summary>
        /// Check to see if the profile settings file has not been loaded into VRS
        /// </summary>
        /// <returns>True if profile is not loaded in VRS</returns>
        public bool VRSProfileNeedsToBeLoaded()
        {
            bool bNeedsToBeLoaded = true;
            Galtarix.VrsInfo.VRSInfoClass scanProf = null;
            string strVRSFolder = null;
            string strVRSProfName = null;
            string strFullProfPath = null;

            try
            {
                try
                {
                    scanProf = new Galtarix.VrsInfo.VRSInfoClass();
                }
                catch( System.Exception )
                {
                }

                // The source of the VRS active profile depends on compatibility: the full path for
                // fully compatible installs, folder plus default name for partially compatible
                // ones, and the registry otherwise.
                if( scanProf != null && m_bVRSFullyCompatible )
                {
                    scanProf.GetFullProfilePath( ref strFullProfPath );
                }

                if( strFullProfPath != null && strFullProfPath.Length > 0 )
                {
                    strVRSFolder = Path.GetDirectoryName( strFullProfPath );
                    strVRSProfName = Path.GetFileNameWithoutExtension( strFullProfPath );
                }
                else if( scanProf != null && m_bVRSPartiallyCompatible )
                {
                    scanProf.GetProfileFolder( ref strVRSFolder );
                    scanProf.GetDefaultProfile( ref strVRSProfName );
                }
                else
                {
                    using( RegistryKey rkUserVRSSettings = Registry.CurrentUser.OpenSubKey( @"Software\Galtarix\Condor\1.0\Settings" ) )
                    {
                        strVRSProfName = ( rkUserVRSSettings == null ) ? "" : (string)rkUserVRSSettings.GetValue( "Active profile name", "" );
                    }

                    using( RegistryKey rkMachineVRSSettings = Registry.LocalMachine.OpenSubKey( @"Software\Galtarix\Condor" ) )
                    {
                        strVRSFolder = ( rkMachineVRSSettings == null ) ? "" : (string)rkMachineVRSSettings.GetValue( "Path", "" );
                    }
                }

                string strFQVRSProfilePath = Path.Combine( strVRSFolder, strVRSProfName + cm_strVRSProfileExt );
                string strFQAscentProfilePath = Path.Combine( m_strLocalProfilePath, ProfileName + cm_strVRSProfileExt );
                strFQVRSProfilePath = Path.GetFullPath(strFQVRSProfilePath);
                strFQAscentProfilePath = Path.GetFullPath(strFQAscentProfilePath);

                // No load is needed when VRS reports an active profile name and either VRS already
                // points at this profile's file (case-insensitive, full paths) or this profile's
                // .cps file does not exist.
                if( !string.IsNullOrEmpty(strVRSProfName) && 
                    ( string.Compare( strFQVRSProfilePath, strFQAscentProfilePath, StringComparison.OrdinalIgnoreCase) == 0 ||
                      File.Exists( strFQAscentProfilePath ) == false ) )
                {
                    bNeedsToBeLoaded = false;
                }
            }
            finally
            {
                if( scanProf != null )
                {
                    if( Marshal.IsComObject( scanProf ) )
                        Marshal.ReleaseComObject( scanProf );
                    scanProf = null;
                }
            }

            return bNeedsToBeLoaded;
        }

        /// <summary>
        /// Update VRS with the current profile being used by this scan source
        /// </summary>
        /// <returns>True if profile loaded and false if not</returns>
        public bool SetVRSProfile()
        {
            VRSInfoClass scanProf = null;

            try
            {
                try
                {
                    scanProf = new Galtarix.VrsInfo.VRSInfoClass();
                }
                catch( System.Exception )
                {
                }

                bool bSetWorked = false;

                if( scanProf != null )
                {
                    if( m_bVRSFullyCompatible )
                    {
                        // VRS takes the path without the .cps extension. It is the folder from
                        // VRSProfilePath joined with the bare profile name.
                        string strFQProfPath = Path.GetDirectoryName(VRSProfilePath);
                        strFQProfPath = Path.Combine(strFQProfPath, ProfileName);
                        scanProf.SetFullProfilePath( strFQProfPath );
                        bSetWorked = true;
                    }

                    if( false == bSetWorked && m_bVRSPartiallyCompatible )
                    {
                        scanProf.SetDefaultProfile( ProfileName );
                        bSetWorked = true;
                    }
                }

                // The registry is written only when neither COM call was made. In that case the
                // return value is still true.
                if( false == bSetWorked )
                {
                    using( RegistryKey rkUserVRSSettings = Registry.CurrentUser.CreateSubKey( @"Software\Galtarix\Condor\1.0\Settings" ) )
                    {
                        rkUserVRSSettings.SetValue( "Active profile name", this.ProfileName );
                    }
                }
            }
            finally
            {
                if( scanProf != null )
                {
                    if( Marshal.IsComObject( scanProf ) )
                        Marshal.ReleaseComObject( scanProf );
                    scanProf = null;
                }
            }

            return true;
        }

        /// <summary>
        /// Determines the name of the profile most recently used in this scan source
        /// </summary>
        /// <returns>
        /// Returns a string representing the profile name most recently used if 
        /// one is available, or an empty string if no recently used profile 
        /// is available
        /// </returns>
        public string GetDefaultProfile()
        {
            string strDefaultProfileName = ProfileName;

            if( string.IsNullOrEmpty(ProfileName) )
            {
                string strStateFile = null;
                strStateFile = Path.Combine(this.m_strLocalProfilePath, cm_strStateFile);

                if( File.Exists( strStateFile ) )
                {
                    lock(m_oLockObject)
                    {
                        using (StreamReader oStateFile = File.OpenText( strStateFile ))
                        {
                            strDefaultProfileName = oStateFile.ReadLine();
                        }
                    }
                }

                if( string.IsNullOrEmpty( strDefaultProfileName ) )
                {
                    return "";
                }
            }

            return strDefaultProfileName;
        }

        /// <summary>
        /// Return whether or not the ConfigureScanner.Run method is available to normal user 
        /// that does not have rights to access the shared DCSetup registry subkey
        /// </summary>
        /// <returns>True if ConfigureScanner is available and false if not</returns>
        public bool AddScannerDialogAvailable()
        {
            bool bReturn = false;

            if( m_bVRSFullyCompatible )
            {
                try
                {
                    Assembly vrsScannerUIDll = GetConfigureScannerAssembly();
                    bReturn = ( null != vrsScannerUIDll );
                }
                catch
                {
                }
            }

            return bReturn;
        }

        /// <summary>
        /// Sets the location where the various VRS DLLs live
        /// </summary>
        public void SetVRSLocation( string strVRSLocation )
        {
            m_bVRSFullyCompatible = false;
            m_bVRSPartiallyCompatible = false;

            DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
            using( new ComDisposer(oRobustFS) )
            {
                if( !string.IsNullOrEmpty( strVRSLocation ) && true == oRobustFS.DirectoryExists( strVRSLocation, false ) )
                {
                    m_strVRSBinaryPath = strVRSLocation;

                    FileVersionInfo oVRSVersion = null;
                    try
                    {
                        oVRSVersion = FileVersionInfo.GetVersionInfo( Path.Combine( m_strVRSBinaryPath, "VRSInfo.dll" ) );
                    }
                    catch( System.IO.FileNotFoundException )
                    {
                        // Without VRSInfo.dll the binary path is cleared.
                        // GetConfigureScannerAssembly then finds nothing to load.
                        m_strVRSBinaryPath = null;
                    }

                    if( null != oVRSVersion )
                    {
                        if( oVRSVersion.ProductMajorPart >= 5 )
                        {
                            m_bVRSFullyCompatible = true;
                            m_bVRSPartiallyCompatible = true;
                        }
                        else if( oVRSVersion.ProductMajorPart == 4 && oVRSVersion.ProductMinorPart >= 20 )
                        {
                            if( oVRSVersion.ProductMinorPart > 20 || oVRSVersion.ProductBuildPart >= 10 )
                            {
                                m_bVRSFullyCompatible = true;
                                m_bVRSPartiallyCompatible = true;
                            }
                            else
                            {
                                m_bVRSPartiallyCompatible = true;
                            }
                        }
                        else if( oVRSVersion.ProductMajorPart == 4 && oVRSVersion.ProductMinorPart >= 10 )
                        {
                            if( oVRSVersion.ProductMinorPart > 10 || oVRSVersion.ProductBuildPart >= 39 )
                            {
                                m_bVRSPartiallyCompatible = true;
                            }
                        }
                        // else not enough to be useful
                    }
                }
            }
        }

        /// <summary>
        /// Get the shared profile XML as string
        /// </summary>
        /// <returns>String containing xml that lists shared profile folders and update dates</returns>
        public string GetSharedProfileXMLString()
        {
            string strReturn = "";

            try
            {
                DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                using( new ComDisposer(oRobustFS) )
                {
                    if( true == oRobustFS.FileExists( m_strSharedProfileXML, false ) )
                    {
                        // Get shared xml as string
                        strReturn = oRobustFS.ReadFile( m_strSharedProfileXML );
                    }
                }
            }
            catch (System.Exception oEx)
            {
                LogMessage( oEx.Message, 0, 0 );
            }

            return strReturn;
        }

        /// <summary>    
        /// Compares two shared profile folder dates and times
        /// </summary>
        /// <param name="strDateTime1">First string containing UTC date and time</param>
        /// <param name="strDateTime2">Second string containing UTC date and time</param>
        public int CompareProfileFolderDateTime( string strDateTime1, string strDateTime2 )
        {
            DateTime oDateTime1 = DateTime.Parse( strDateTime1 );
            DateTime oDateTime2 = DateTime.Parse( strDateTime2 );

            return DateTimeCompareWithBuffer( oDateTime1, oDateTime2 );
        }


        /// <summary>
        /// Copy local profiles to temp shared profile folder for export
        /// </summary>
        /// <param name="strScanSourceFolderName">Name of scan source folder</param>
        /// <returns>Name of folder containing copied shared profile</returns>
        public string CopySourceProfilesForTransfer( string strScanSourceFolderName )
        {
            string strUploadFolderPath = null;

            if( true == SeizeSharedLock() )
            {
                try
                {
                    // Shared profile folder
                    string strFolderName = Path.GetFileName(strScanSourceFolderName);
                    string strSharedProfile = Path.Combine( m_strSharedProfileParentFolder, strFolderName );

                    DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                    using( new ComDisposer(oRobustFS) )
                    {
                        if( true == oRobustFS.DirectoryExists( strSharedProfile, false ) )
                        {
                            // Generate unique upload folder name for shared profile and xml
                            string strUploadFolder = Path.Combine( m_strSharedProfileParentFolder, Guid.NewGuid().ToString() );

                            // Copy shared profile folder
                            CopyProfileFolder( strSharedProfile, strUploadFolder, strFolderName );

                            // Return temp unique upload folder path
                            strUploadFolderPath = strUploadFolder;
                        }
                    }
                }
                catch (System.Exception oEx)
                {
                    LogMessage( oEx.Message, 0, 0 );
                }
                finally
                {
                    RelinquishSharedLock();
                }
            }

            return strUploadFolderPath;
        }


        /// <summary>
        /// Get the file date modified for a shared profile folder
        /// </summary>
        /// <param name="strFolder">Folder selected from cloud server</param>
        /// <returns>Date modified in UTC string format</returns>
        public string GetProfileFolderModifiedDateTime( string strFolder )
        {
            string strReturn = "";

            if( true == SeizeSharedLock() )
            {
                try
                {
                    // Shared profile folder
                    string strFolderName = Path.GetFileName(strFolder);
                    string strSharedProfile = Path.Combine( m_strSharedProfileParentFolder, strFolderName );

                    // Deserialize shared profile xml
                    SharedProfileFolders oSharedFolders = null;
                    DeserializeSharedProfileXML( m_strSharedProfileXML, ref oSharedFolders );

                    // Get date time for folder
                    DateTime dtDateTime = oSharedFolders.GetDateTime( strSharedProfile );
		    // The "u" format gives universal sortable text, "yyyy-MM-dd HH:mm:ssZ".
		    // CompareProfileFolderDateTime parses this back.
		    strReturn=dtDateTime.ToUniversalTime().ToString("u");
                }
                finally
                {
                    RelinquishSharedLock();
                }
            }

            return strReturn;
        }

        /// <summary>    
        /// Set the file date modified and update of a shared profile folder
        /// </summary>
        /// <param name="strFolder">Folder selected from cloud server</param>
        /// <param name="strDateTime">UTC file data modified</param>
        /// <returns>True if folder date was modified and false if not</returns>
        public bool SetProfileFolderModifiedDateTime( string strFolder, string strDateTime )
        {
            bool bReturn = false;

            if( true == SeizeSharedLock() )
            {
                try
                {
                    // Shared profile folder
                    string strFolderName = Path.GetFileName(strFolder);
                    string strSharedProfile = Path.Combine( m_strSharedProfileParentFolder, strFolderName );

                    // Deserialize shared profile xml
                    SharedProfileFolders oSharedFolders = null;
                    DeserializeSharedProfileXML( m_strSharedProfileXML, ref oSharedFolders );

                    // Set date time for folder
                    DateTime dtDateTime = DateTime.Parse( strDateTime );
                    oSharedFolders.SetDateTime( strSharedProfile, dtDateTime );

                    // Serialize shared profile xml
                    SerializeSharedProfileXML( m_strSharedProfileXML, oSharedFolders );

                    bReturn = true;
                }
                finally
                {
                    RelinquishSharedLock();
                }
            }

            return bReturn;
        }

        /// <summary>
        /// Get the file date last transferred by cloud uploader for a shared profile folder
        /// </summary>
        /// <param name="strFolder">Folder path selected from cloud server</param>
        /// <returns>Date of last upload in UTC string format</returns>
        public string GetProfileFolderTransferDateTime( string strFolder )
        {
            string strReturn = "";

            if( true == SeizeSharedLock() )
            {
                try
                {
                    // Shared profile folder
                    string strFolderName = Path.GetFileName(strFolder);
                    string strSharedProfile = Path.Combine( m_strSharedProfileParentFolder, strFolderName );

                    // Deserialize shared profile xml
                    SharedProfileFolders oSharedFolders = null;
                    DeserializeSharedProfileXML( m_strSharedProfileXML, ref oSharedFolders );

                    // Get date time for folder
                    DateTime dtDateTime = oSharedFolders.GetTransferDateTime( strSharedProfile );
		    strReturn=dtDateTime.ToUniversalTime().ToString("u");
                }
                finally
                {
                    RelinquishSharedLock();
                }
            }

            return strReturn;
        }

        /// <summary>    
        /// Set the file date last transferred by cloud uploader to a shared profile folder
        /// </summary>
        /// <param name="strFolder">Folder path selected from cloud server</param>
        /// <param name="strDateTime">UTC date of last file transfer</param>
        /// <returns>True if folder date was modified and false if not</returns>
        public bool SetProfileFolderTransferDateTime( string strFolder, string strDateTime )
        {
            bool bReturn = false;

            if( true == SeizeSharedLock() )
            {
                try
                {
                    // Shared profile folder
                    string strFolderName = Path.GetFileName(strFolder);
                    string strSharedProfile = Path.Combine( m_strSharedProfileParentFolder, strFolderName );

                    // Deserialize shared profile xml
                    SharedProfileFolders oSharedFolders = null;
                    DeserializeSharedProfileXML( m_strSharedProfileXML, ref oSharedFolders );

                    // Set date time for folder
                    DateTime dtDateTime = DateTime.Parse( strDateTime );
                    oSharedFolders.SetTransferDateTime( strSharedProfile, dtDateTime );

                    // Serialize shared profile xml
                    SerializeSharedProfileXML( m_strSharedProfileXML, oSharedFolders );

                    bReturn = true;
                }
                finally
                {
                    RelinquishSharedLock();
                }
            }

            return bReturn;
        }

        /// <summary>
        ///  Copy all shared profile and xml folders to a temp folder for transmit
        /// </summary>
        /// <param name="strTargetFolder">Top level folder for shared scanner profile</param>
        public bool CopySharedProfileFolders( string strTargetFolder )
        {
            bool bReturn = false;

            if( true == SeizeSharedLock() )
            {
                try
                {
                    DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                    using( new ComDisposer(oRobustFS) )
                    {
                        // Make sure the target folder already exists
                        if( false == oRobustFS.DirectoryExists( strTargetFolder, false ) )
                        {
                            oRobustFS.CreateDirectory( strTargetFolder );
                        }

                        // Synchronize profile folder integrity and date folders
                        CheckSharedFolderIntegrity();

                        // Deserialize shared profile xml schema to get a list of shared profile folders
                        SharedProfileFolders oSharedFolders = null;
                        DeserializeSharedProfileXML( m_strSharedProfileXML, ref oSharedFolders );

                        // Copy each shared profile folder in the shared profile xml schema
                        bool bCopiedAny = false;
                        foreach( SharedFolderElement oProfile in oSharedFolders.FolderElements )
                        {
                            if( true == oRobustFS.DirectoryExists( oProfile.Name, false ) )
                            {
                                string strFolderName = Path.GetFileName( oProfile.Name );
                                string strTargetProfilePath = Path.Combine( strTargetFolder, strFolderName );

                                CopyProfileFolder( oProfile.Name, strTargetProfilePath, strFolderName );

                                bCopiedAny = true;
                            }
                        }

                        // Copy shared profile xml list
                        if( true == bCopiedAny )
                        {
                            SerializeSharedProfileXML( Path.Combine( strTargetFolder, cm_strSharedXMLFileName ), oSharedFolders );

                            bReturn = true;
                        }
                    }
                }
                catch (System.Exception oEx)
                {
                    LogMessage( oEx.Message, 0, 0 );
                    throw;
                }
                finally
                {
                    RelinquishSharedLock();
                }
            }

            return bReturn;
        }

        /// <summary>
        /// Copy a shared profile folder to a temp folder for sync
        /// </summary>
        /// <param name="strProfileFolder">Profile folder path</param>
        /// <param name="strTargetFolder">Folder path of temp folder</param>
        /// <param name="bIncludeXML">True to include xml list and false if not</param>
        /// <returns>True if copied and false if not</returns>
        public bool CopySharedProfileFolder( string strProfileFolder, string strTargetFolder, bool bIncludeXML )
        {
            bool bReturn = false;

            if( true == SeizeSharedLock() )
            {
                try
                {
                    DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                    using( new ComDisposer(oRobustFS) )
                    {
                        // Make sure the target folder already exists
                        if( false == oRobustFS.DirectoryExists( strTargetFolder, false ) )
                        {
                            oRobustFS.CreateDirectory( strTargetFolder );
                        }

                        // Synchronize profile folder integrity and date folders
                        CheckSharedFolderIntegrity();

                        // Copy profile folder
                        if( false == string.IsNullOrEmpty( strProfileFolder ) )
                        {
                            string strFolderName = Path.GetFileName( strProfileFolder );
                            string strSharedProfilePath = Path.Combine( m_strSharedProfileParentFolder, strFolderName );
                            string strTargetProfilePath = Path.Combine( strTargetFolder, strFolderName );

                            // For single profile update, do not copy .local files.
                            if( oRobustFS.DirectoryExists( strSharedProfilePath, false ) )
                            {
                                CopyProfileFolder( strSharedProfilePath, strTargetProfilePath, strFolderName );
                            }
                        }

                        // If requested, copy shared profile xml list
                        if( true == bIncludeXML )
                        {
                            // Deserialize shared profile xml scheme to get a list of shared profile folders
                            SharedProfileFolders oSharedFolders = null;
                            DeserializeSharedProfileXML( m_strSharedProfileXML, ref oSharedFolders );

                            // Copy shared profile xml list
                            SerializeSharedProfileXML( Path.Combine( strTargetFolder, cm_strSharedXMLFileName ), oSharedFolders );
                        }

                        bReturn = true;
                    }
                }
                catch (System.Exception oEx)
                {
                    LogMessage( oEx.Message, 0, 0 );
                    throw;
                }
                finally
                {
                    RelinquishSharedLock();
                }
            }

            return bReturn;
        }

        /// <summary>
        /// Save shared profile xml file to shared folder
        /// </summary>
        public bool SaveSharedProfileXMLFromString( string strXML, string strTargetFolder )
        {
            bool bReturn = false;
            try
            {
                // An empty or null string writes nothing and returns false.
                if( false == string.IsNullOrEmpty( strXML ) )
                {
                    DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                    using( new ComDisposer(oRobustFS) )
                    {
                        // Make sure the target folder already exists
                        if( false == oRobustFS.DirectoryExists( strTargetFolder, false ) )
                        {
                            oRobustFS.CreateDirectory( strTargetFolder );
                        }

                        // Create path to shared profile path
                        string strFilePath = Path.Combine( strTargetFolder, cm_strSharedXMLFileName );

                        // Write string as file
                        oRobustFS.WriteFile( strFilePath, strXML );

                        bReturn = true;
                    }
                }
            }
            catch (System.Exception oEx)
            {
                LogMessage( oEx.Message, 0, 0 );
            }

            return bReturn;
        }


        /// <summary>
        /// Save the current VRS profile settings locally 
        /// </summary>
        /// <returns>Returns true if VRS profile was saved and false if not</returns>
        private bool SaveVRSProfile()
        {
            bool bReturn = false;
            if( true == m_bVRSFullyCompatible )
            {
                VRSInfoClass oVRSInfo = new VRSInfoClass();
                using( new ComDisposer(oVRSInfo) )
                {
                    try
                    {
                        // Pass the path and file name sans .cps
                        // The API adds the ext 
                        string strPath = Path.GetDirectoryName( VRSProfilePath );
                        strPath = Path.Combine( strPath, ProfileName );
                        oVRSInfo.SaveVRSProfile( strPath );
                        bReturn = true;
                    }
                    catch(System.Exception oEx)
                    {
                        LogMessage( oEx.Message, 0, 0 );
                    }
                }
            }

            return bReturn;
        }

        /// <summary>
        /// Event Handler for VRSProfileNotify, called when VRS modifies a profile and then saves it
        /// </summary>
        /// <param name="svProfilePath">File path for the profile, ignored in this app.</param>
        private void OnVRSProfileModified( ref sbyte svProfilePath )
        {
            SetUsingLocalProfiles( true, DateTime.Now );
        }

        /// <summary>
        /// Called when new source is selected or when first instance is created
        /// </summary>
        private void SourceChanged()
        {
            m_strFSSourceName = FileNameConverter.ValidName(m_strSourceName);
            m_strLocalProfilePath = Path.Combine( m_strLocalProfileParentFolder, m_strFSSourceName );
            m_strSharedProfilePath = Path.Combine( m_strSharedProfileParentFolder, m_strFSSourceName );

            InitializeLocalFolder();

            // The buffer is sized to the long path and its terminating zero, since a short name is
            // no longer than the long path it comes from.
            StringBuilder localProfileShortPath = new StringBuilder(m_strLocalProfilePath.Length + 1);
            GetShortPathName(m_strLocalProfilePath, localProfileShortPath, localProfileShortPath.Capacity);
            m_strLocalProfilePathShort = localProfileShortPath.ToString();

            UpdateSharedProfilesExist();
            UpdateSourceProfileStatus(); // Update this source specifically
            if( true == SourceProfilesAreShared )
            {
                // See of local profiles are out of date with shared
                UpdateLocalFromShared( false );
            }

            // A new source always starts with no profile selected. The empty name does not
            // overwrite state.txt.
            ProfileName = ""; // Default state
        }

        /// <summary>
        /// Called when a new profile is selected
        /// </summary>
        private void ProfileChanged()
        {
            try
            {
                if( !string.IsNullOrEmpty( ProfileName ) && !string.IsNullOrEmpty( m_strFSSourceName ) )
                {
                    DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                    using( new ComDisposer(oRobustFS) )
                    {
                        if( true == oRobustFS.DirectoryExists( m_strLocalProfilePath, false ) )
                        {
                            string strStateFilePath = Path.Combine(this.m_strLocalProfilePath, cm_strStateFile);
                            // The same lock guards the reads and writes of state.txt and the
                            // marker files within this instance.
                            lock(m_oLockObject)
                            {
                                using(StreamWriter oStateFile = File.CreateText( strStateFilePath ))
                                {
                                    oStateFile.WriteLine(ProfileName);
                                }
                            }
                        }
                    }
                }
            }
            catch(System.IO.IOException oEx)
            {
                LogMessage( oEx.Message, 0, 0 );
            }
        }

        /// <summary>
        /// Initializes a local source folder for a source and all local profiles if not already there
        /// </summary>
        private void InitializeLocalFolder()
        {
            try
            {
                DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                using( new ComDisposer(oRobustFS) )
                {
                    if( false == oRobustFS.DirectoryExists( m_strLocalProfilePath, false ) )
                    {
                        oRobustFS.CreateDirectory( m_strLocalProfilePath );
                    }
                }
            }
            catch( System.Exception oEx )
            {
                LogMessage( oEx.Message, 0, 0 );
                throw;
            }
        }

        /// <summary>
        /// Updates a local source folder from shared for this source
        ///  unless local profile date modified after updated sync file 
        /// </summary>
        private void UpdateLocalFromShared( bool bForceUpdate )
        {
            try
            {
                DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                using( new ComDisposer(oRobustFS) )
                {
                    if( true == SeizeSharedLock() )
                    {
                        try
                        {
                            if( true == oRobustFS.DirectoryExists( m_strSharedProfilePath, false ) )
                            {
                                DateTime dtSharedDate = DateTime.MinValue;
                                // A forced update (revert) skips the date check. Even then,
                                // nothing happens unless the shared source folder exists.
                                if( true == LocalProfilesNeedUpdating( ref dtSharedDate ) || bForceUpdate == true )
                                {
                                    string strTempFolderPath = m_strLocalProfilePath + cm_strUpdateExt;

                                    // Sequence profile folder copy: copy, monitor date, remove old, rename new
                                    CopyProfileFolder( m_strSharedProfilePath, strTempFolderPath, m_strFSSourceName );
                                    oRobustFS.RemoveDirectory( m_strLocalProfilePath, true ); // Must do this to preserve changed dates
                                    RenameProfileFolder( strTempFolderPath, m_strLocalProfilePath );
                                    SetUsingLocalProfiles( false, dtSharedDate );
                                }
                            }
                        }
                        catch (System.Exception oEx)
                        {
                            LogMessage( oEx.Message, 0, 0 );
                            throw;
                        }
                        finally
                        {
                            RelinquishSharedLock();
                        }
                    }
                }
            }
            catch( System.Exception oEx )
            {
                LogMessage( oEx.Message, 0, 0 );
                throw;
            }
        }

        /// <summary>
        /// ccheck shared profile folder to see if profile folders and xml list are synchronized
        /// </summary>
        private void CheckSharedFolderIntegrity()
        {
            DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
            using( new ComDisposer(oRobustFS) )
            {
                if( true == oRobustFS.DirectoryExists( m_strSharedProfileParentFolder, false ) )
                {
                    // Check shared update and save items and repair
                    if( false == CrashRecovery() )
                    {
                        CrashCleanup();
                    }
                }
                else
                {
                    oRobustFS.CreateDirectory( m_strSharedProfileParentFolder );
                }
            }
        }


        /// <summary>
        /// Checks the shared profiles that are out of sync and attempts to repair
        /// </summary>
        private bool CrashRecovery()
        {
            // Note: Must be called with shared lock.
            bool bReturn = false;

            // Without a selected source, the per-source shared path is unknown. Returning false
            // hands the work to CrashCleanup, which copes with an empty path.
            if( string.IsNullOrEmpty( m_strFSSourceName ) )
            {
                return false; // No scan sourced selected yet.
            }

            DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
            using( new ComDisposer(oRobustFS) )
            {
                // Check for system crash in middle of profile folder upgrade
                // Shared update and shared save work together, restore save and update if xml standard are there
                // Standardize shared profile folder to prior good state
                if(true == oRobustFS.FileExists( m_strSharedProfileXML, false ) && 
                    true == oRobustFS.FileExists( m_strSharedProfileXML + cm_strUpdateExt, false ) && 
                    true == oRobustFS.DirectoryExists( m_strSharedProfilePath, false ) && 
                    true == oRobustFS.DirectoryExists( m_strSharedProfilePath + cm_strUpdateExt, false ) )
                {
                    try
                    {
                        RenameProfileFolder( m_strSharedProfilePath, m_strSharedProfilePath + cm_strSaveExt );
                        RenameProfileFolder( m_strSharedProfilePath + cm_strUpdateExt, m_strSharedProfilePath );
                        oRobustFS.RemoveDirectory( m_strSharedProfilePath + cm_strSaveExt, true );
                        
                        // Sequence remove xml list
                        // Shared update and shared save work together, restore save and update if xml standard are there
                        // Standardize shared profile xml to prior good state
                        oRobustFS.MoveFile( m_strSharedProfileXML, m_strSharedProfileXML + cm_strSaveExt );
                        oRobustFS.MoveFile( m_strSharedProfileXML + cm_strUpdateExt, m_strSharedProfileXML );
                        oRobustFS.DeleteFile( m_strSharedProfileXML + cm_strSaveExt, true );

                        // Successful crash recovery
                        bReturn = true;
                    }
                    catch (System.Exception oEx)
                    {
                        // A failed recovery is logged but not rethrown. The caller then runs
                        // CrashCleanup to bring the folder back to a consistent state.
                        LogMessage( oEx.Message, 0, 0 );
                    }
                }
            }
            
            return bReturn;
        }


        /// <summary>
        /// Checks the shared profiles that are out of sync and attempts to repair
        /// </summary>
        private void CrashCleanup()
        {
            bool bRemoveOrphanFolder = false;
            DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
            using( new ComDisposer(oRobustFS) )
            {
                // Move xml from orphaned save
                if( (false == oRobustFS.FileExists( (m_strSharedProfileXML), false )) && 
                    (true == oRobustFS.FileExists( (m_strSharedProfileXML + cm_strSaveExt), false )) )
                {
                    oRobustFS.MoveFile( m_strSharedProfileXML + cm_strSaveExt, m_strSharedProfileXML );
                }

                if( !string.IsNullOrEmpty( m_strSharedProfilePath ) && false == oRobustFS.DirectoryExists( m_strSharedProfilePath, false ) )
                {
                    // Move profile or temp folder from orphaned save
                    if( (true == oRobustFS.DirectoryExists( (m_strSharedProfilePath + cm_strSaveExt), false )) )
                    {
                        RenameProfileFolder( m_strSharedProfilePath + cm_strSaveExt, m_strSharedProfilePath );
                    }
                    else  // Remove folder from xml
                    {
                        bRemoveOrphanFolder = true;
                    }
                }
                
                // Remove orphaned update file
                if( true == oRobustFS.FileExists( (m_strSharedProfileXML + cm_strUpdateExt), false ) )
                {
                    oRobustFS.DeleteFile( m_strSharedProfileXML + cm_strUpdateExt, true );
                }

                // Remove orphaned save file
                if( true == oRobustFS.FileExists( (m_strSharedProfileXML + cm_strSaveExt), false ) )
                {
                    oRobustFS.DeleteFile( m_strSharedProfileXML + cm_strSaveExt, true );
                }

                // Remove orphaned update folder
                // Remove orphaned save folder
                if( !string.IsNullOrEmpty( m_strSharedProfilePath ) )
                {
                    if( true == oRobustFS.DirectoryExists( (m_strSharedProfilePath + cm_strUpdateExt), false ) )
                    {
                        oRobustFS.RemoveDirectory( m_strSharedProfilePath + cm_strUpdateExt, true );
                    }

                    if( true == oRobustFS.DirectoryExists( (m_strSharedProfilePath + cm_strSaveExt), false ) )
                    {
                        oRobustFS.RemoveDirectory( m_strSharedProfilePath + cm_strSaveExt, true );
                    }
                }
            }


            // Remove orphan xml listing
            SharedProfileFolders oSharedFolders = null;
            DeserializeSharedProfileXML( m_strSharedProfileXML, ref oSharedFolders );
            if( true == bRemoveOrphanFolder && true == oSharedFolders.Exists( m_strSharedProfilePath ) )
            {
                oSharedFolders.Remove( m_strSharedProfilePath, false );
                SerializeSharedProfileXML( m_strSharedProfileXML, oSharedFolders );
            }
        }

        /// <summary>
        /// Switch between local and shared profiles
        /// </summary>
        /// <param name="bLocal">True, use local profiles, False, use shared profiles</param>
        /// <param name="dtModified">DateTime stamp for modified local profiles or last shared update</param>
        private void SetUsingLocalProfiles( bool bLocal, DateTime dtModified )
        {
            // We cannot use local profiles if remote profiles don't exist
            if( false == m_bSharedProfilesExist )
            {
                return;
            }

            string strLocalProfiles = Path.Combine( m_strLocalProfilePath, m_strFSSourceName + cm_strLocalExt );
            string strSyncProfiles = Path.Combine( m_strLocalProfilePath, m_strFSSourceName + cm_strSyncExt );

            StreamWriter swLocal = null;
            try
            {
                // Synchronized monitor to handle occasional .net bug that reports file still in use
                lock(m_oLockObject)
                {
                    if( true == bLocal )
                    {
                        if( true == File.Exists( strSyncProfiles ) )
                        {
                            File.Delete( strSyncProfiles );
                        }

                        swLocal = File.CreateText(strLocalProfiles);
                        swLocal.Close();
                        swLocal = null;
                        // The .local marker is stamped in local time and the .sync marker in UTC.
                        // Only the .sync date is read back, through GetLastWriteTimeUtc, and
                        // compared with shared dates.
                        File.SetLastWriteTime( strLocalProfiles, dtModified );

                        m_bSourceProfilesAreShared = false;
                        m_bSourceIsModified = true;

                    }
                    else
                    {
                        if( true == File.Exists( strLocalProfiles ) )
                        {
                            File.Delete( strLocalProfiles );
                        }

                        swLocal = File.CreateText(strSyncProfiles);
                        swLocal.Close();
                        swLocal = null;
                        File.SetLastWriteTimeUtc( strSyncProfiles, dtModified.ToUniversalTime() );

                        m_bSourceProfilesAreShared = true;
                        m_bSourceIsModified = false;
                    }

                }
            }
            catch( System.Exception oEx )
            {
                LogMessage( oEx.Message, 0, 0 );
                throw;
            }
            finally
            {
                if( null != swLocal )
                {
                    swLocal.Close();
                }
            }
        }

        /// <summary>
        /// Deleted the selected profile from local storage
        /// </summary>
        private bool DeleteSelectedProfile( string strProfileName )
        {
            bool bReturn = false;
            try
            {
                string strScanProfileName = Path.Combine( m_strLocalProfilePath, strProfileName );

                string strFileName = strScanProfileName + cm_strScanProfileExt;
                if( File.Exists( strFileName ) )
                {
                    File.Delete( strFileName );
                    bReturn = true;
                }

                strFileName = strScanProfileName + cm_strVRSProfileExt;
                if( File.Exists( strFileName ) )
                {
                    File.Delete( strFileName );
                    bReturn = true;
                }
            }
            catch( System.Exception oEx )
            {
                LogMessage( oEx.Message, 0, 0 );
                throw;
            }

            return bReturn;
        }


        /// <summary>
        /// Determines location for a source profile and updates indicators 
        /// </summary>
        private void UpdateSourceProfileStatus()
        {
            if( m_strFSSourceName != null && m_strFSSourceName.Length > 0 )
            {
                string strLocalProfile = Path.Combine( m_strLocalProfilePath, m_strFSSourceName + cm_strLocalExt );
                string strSyncProfile = Path.Combine( m_strLocalProfilePath, m_strFSSourceName + cm_strSyncExt );

                // Indicate CASMonitor update or latest is needed
                // Update local from shared if latest is needed after each trigger
                if( false == m_bSharedProfilesExist )
                {
                    m_bSourceProfilesAreShared = false;
                    m_bSourceIsModified = false;
                    return;
                }

                DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                using( new ComDisposer(oRobustFS) )
                {
                    if( true == oRobustFS.FileExists( strLocalProfile, false ) )
                    {
                        m_bSourceProfilesAreShared = false;
                        m_bSourceIsModified = true;
                    }
                    else if( true == oRobustFS.FileExists( strSyncProfile, false ) )
                    {
                        m_bSourceProfilesAreShared = true;
                        m_bSourceIsModified = false;
                    }
                    else
                    {
                        // Get/check for local profiles
                        string[] strLocalFilePaths = null;
                        oRobustFS.GetFiles( m_strLocalProfilePath, "*" + cm_strScanProfileExt, out strLocalFilePaths ); 

                        if( null != strLocalFilePaths && strLocalFilePaths.Length > 0 )
                        {
                            m_bSourceProfilesAreShared = false;
                            SetUsingLocalProfiles( true, DateTime.Now );
                        }
                        else
                        {
                            m_bSourceProfilesAreShared = true;
                            m_bSourceIsModified = false;
                        }
                    }
                }
            }
            else
            {
                m_bSourceProfilesAreShared = false;
                m_bSourceIsModified = false;
            }
        }

        /// <summary>
        /// Log a message to the engines trace log, the admin utility, or the unit test 
        /// </summary>
        private void LogMessage( string strMsg, int nErr, int nScanSourceErr )
        {
            CaptureLog oCaptureLog = new CaptureLog();
            
            // Frame 1 is the caller of LogMessage, so the log names the method that failed rather
            // than LogMessage itself.
            string strMethod = new StackFrame(1,true).ToString();

            try
            {
                string stackFrame = new StackTrace(1).ToString().Trim();
                // format is " at blahblah" so break on tab and snip "at "
                string[] parts = stackFrame.Split(new char[] { '\t' });
                if (parts.Length > 1)
                {
                    strMethod = parts[1].Trim().Substring(3);
                }
            }
            catch(Exception)
            {
            }

            oCaptureLog.LogError(
                strMethod,   // Log the method that failed
                (int)0,      // The Batch ID of the error 
                (int)0,      // The Document ID of the error 
                nErr,        // The non-scan source error
                nScanSourceErr, // The scan source error
                (int)0,      // The page ID of the error
                strMsg.Replace(Environment.NewLine, string.Empty),     // Error message
                "",          // reserved
                ""           // reserved
                );         
        }

        /// <summary>
        /// Initialize static registry data using on first use
        /// </summary>
        private void InitRegistryData()
        {
            // Double-checked locking means the registry paths are read once per process, and only
            // the first construction pays for the lock.
            if( false == sm_bRegistryDataInitialized ) 
            {
                lock(sm_oDataLock)
                {
                    if( false == sm_bRegistryDataInitialized ) 
                    {
                        sm_strAscentServerFiles = AscentInfo.ServerPath;
                        sm_strAscentLocalFiles = AscentInfo.LocalPath;

                        sm_bRegistryDataInitialized = true;
                    }
                }
            }
        }

        /// <summary>
        /// Open the shared profile database for exclusive access
        /// </summary>
        private IKdoDatabase GetDatabase()
        {
            if( null == m_oDatabase )
            {
                m_oDatabase = new KdoDatabaseClass();
                m_oDatabase.ActivatePassword = "<ACTIVATE_PASSWORD>";
                m_oDatabase.Open();
            }

            return m_oDatabase;
        }


        /// <summary>
        /// Open the shared profile database for exclusive access
        /// </summary>
        private bool SeizeSharedLock()
        {
            // Only use this lock to manage the shared scanner profile for one client
            if( null != m_oSharedFolderLock && true == m_oSharedFolderLock.IsSeized )
            {
                return false;
            }

            try
            {
                // The semaphore is named after a path under the shared parent. Every workstation
                // that uses the same server folder therefore contends on the same name.
                string strSemaphoreName = Path.Combine( m_strSharedProfileParentFolder, "SharedProfile.update" );
                m_oSharedFolderLock = GetDatabase().GetSemaphore( SemaphoreType.SemaphoreTypePhysical, strSemaphoreName );
                m_oSharedFolderLock.Seize( true, 10, 500 ); // Wait up to 5 seconds for the lock
            }
            catch( System.Exception )
            {
                RelinquishSharedLock();
            }

            return ( null != m_oSharedFolderLock && m_oSharedFolderLock.IsSeized );
        }

        /// <summary>
        /// Relinquish the shared profile database exlusive lock
        /// </summary>
        private void RelinquishSharedLock()
        {
            if( null != m_oSharedFolderLock )
            {
                if( m_oSharedFolderLock.IsSeized )
                {
                    m_oSharedFolderLock.Relinquish();
                }

                if( Marshal.IsComObject( m_oSharedFolderLock ) )
                    Marshal.ReleaseComObject( m_oSharedFolderLock );
                m_oSharedFolderLock = null;
            }

            if( null != m_oDatabase )
            {
                // Be sure there is no transaction
                if( true == m_oDatabase.IsInTransaction )
                {
                    //The semaphore lock is used outside of the transaction
                    //It is possible when the a Ctrl-Shift-ESC happens when the semaphore is locked and before it is relinquished
                    //Roll back the transaction will cause the semaphore lock
                    try
                    {
                        m_oDatabase.RollbackTransaction();
                    }
                    catch (System.Exception oEx)
                    {
                        LogMessage( oEx.Message, 0, 0 );
                    }
                }

                if( m_oDatabase.IsOpen )
                {
                    try
                    {
                        m_oDatabase.Close();
                    }
                    catch (System.Exception oEx)
                    {
                        LogMessage( oEx.Message, 0, 0 );
                    }
                }

                if( Marshal.IsComObject( m_oDatabase ) )
                    Marshal.ReleaseComObject( m_oDatabase );
                m_oDatabase = null;
            }
        }

        /// <summary>
        /// Deserialize a shared profile XML
        /// </summary>
        /// <param name="strFilePath">Path to file location to read and deserialize xml</param>
        /// <param name="oSharedFolders">Returns shared folders list</param>
        private void DeserializeSharedProfileXML( string strFilePath, ref SharedProfileFolders oSharedFolders )
        {
            StreamReader oStreamFile = null;

            DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
            using( new ComDisposer(oRobustFS) )
            {
                // Whether the file exists is checked once, before the loop, so a missing list is
                // created only on the first pass. Retries re-read what is on disk.
                bool bReCreateXML = (false == oRobustFS.FileExists( strFilePath, false ));
                oRobustFS.OperationStart( strFilePath, "" );

                bool bRetry = false;
                do
                {
                    try
                    {
                        // Create shared profile xml if missing
                        if( true == bReCreateXML )
                        {
                            CreateSharedProfileXML( strFilePath ); 
                            bReCreateXML = false; // Next time
                        }

                        XmlSerializer oProfileScheme = new XmlSerializer( typeof( SharedProfileFolders ) );
                        oStreamFile = new StreamReader( strFilePath, new UTF8Encoding() );
                        oSharedFolders = (SharedProfileFolders)oProfileScheme.Deserialize( oStreamFile );
                    }
                    catch( System.Exception oEx )
                    {
                        oSharedFolders = null;
                        // Failures are retried for as long as the robust filesystem allows. After
                        // that, the result is left null and the exception is rethrown.
                        bRetry = oRobustFS.OperationNeedsRetry(true);
                        if (!bRetry)
                        {
                            LogMessage( oEx.Message, 0, 0 );
                            throw;
                        }
                    }
                    finally
                    {
                        if( null != oStreamFile )
                        {
                            oStreamFile.Close();
                        }
                    }
                }
                while (bRetry);
            }
        }


        /// <summary>
        /// Serialize a shared profile XML
        /// </summary>
        /// <param name="strFilePath">Path to file location to write serialized xml</param>
        /// <param name="oSharedFolders">Shared folders objects to serialize into xml</param>
        private void SerializeSharedProfileXML( string strFilePath, SharedProfileFolders oSharedFolders )
        {
            Stream oFileStream = null;
            XmlTextWriter oXML = null;

            DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
            using( new ComDisposer(oRobustFS) )
            {

                oRobustFS.OperationStart( "", strFilePath );

                bool bRetry = false;
                do
                {
                    try
                    {
                        // Serialize report node file
                        XmlSerializer oProfileScheme = new XmlSerializer( typeof( SharedProfileFolders ) );
                        // FileMode.Create truncates any existing file, so a retry rewrites the
                        // whole list.
                        oFileStream = new FileStream( strFilePath, FileMode.Create );
                        oXML = new XmlTextWriter( oFileStream, new UTF8Encoding() );
                        oXML.Formatting = Formatting.Indented;
                        oProfileScheme.Serialize( oXML, oSharedFolders );
                    }
                    catch( System.Exception oEx )
                    {             
                        bRetry = oRobustFS.OperationNeedsRetry(true);
                        if (!bRetry)
                        {
                            LogMessage( oEx.Message, 0, 0 );
                            throw;
                        }
                    }
                    finally
                    {
                        if( null != oXML )
                        {
                            oXML = null;
                        }

                        if( null != oFileStream )
                        {
                            oFileStream.Close();
                        }
                    }
                }
                while ( bRetry );
            }
        }

        /// <summary>
        /// Create the default shared profile XML 
        /// </summary>
        /// <param name="strFilePath">Path to file location to deserialize xml</param>
        private void CreateSharedProfileXML( string strFilePath )
        {
            SharedProfileFolders oSharedFolders = new SharedProfileFolders();

            string[] strFolders = Directory.GetDirectories( m_strSharedProfileParentFolder );

            foreach( string strPath in strFolders )
            {
                oSharedFolders.SetDateTime( strPath, Directory.GetLastWriteTimeUtc( strPath ) );
            }

            SerializeSharedProfileXML( strFilePath, oSharedFolders );
        }

        /// <summary>    
        /// Compare local profile date and updated on update to shared profile date to see if update is needed
        /// Uses updated date on update folder set when uploading shared for regular folder changes defeat
        /// </summary>
        private bool LocalProfilesNeedUpdating( ref DateTime dtShared )
        {
            bool bReturn = false;

            string strSyncProfiles = Path.Combine( m_strLocalProfilePath, m_strFSSourceName + cm_strSyncExt );

            // Compare updated and shared date of local profile to shared profile folder 
            DateTime dtSyncProfiles = File.GetLastWriteTimeUtc( strSyncProfiles );

            // Deserialize shared profile xml
            SharedProfileFolders oSharedFolders = null;
            DeserializeSharedProfileXML( m_strSharedProfileXML, ref oSharedFolders );

            // Get date time for folder
            dtShared = oSharedFolders.GetDateTime( m_strSharedProfilePath );

            // Compare date times
            if( DateTimeCompareWithBuffer( dtSyncProfiles, dtShared ) < 0 )
            {
                bReturn = true;
            }

            return bReturn;
        }

        /// <summary>
        /// Copies the profile folder path to other path
        /// </summary>
        /// <param name="strFromPath">Folder path to source copy profile folder</param>
        /// <param name="strToPath">Folder path for destination profile copy folder</param>
        /// <param name="strSourceName">Name of scanner profile source</param>
        private void CopyProfileFolder( string strFromPath, string strToPath, string strSourceName )
        {
            // Copy folder except for .local and .sync files
            DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
            using( new ComDisposer(oRobustFS) )
            {   
                oRobustFS.CopyDirectory( strFromPath, strToPath );

                // Remove compare to shared file
                if( !string.IsNullOrEmpty( strSourceName ) )
                {
		    // Remove .local file if it exists.
		    string fullFileName = Path.Combine( strToPath, strSourceName + cm_strLocalExt );
		    if( true == oRobustFS.FileExists( fullFileName, false ) )
		    {
                        oRobustFS.DeleteFile( fullFileName, true );
		    }

		    // Remove .sync file if it exists.
		    fullFileName = Path.Combine( strToPath, strSourceName + cm_strSyncExt );
		    if( true == oRobustFS.FileExists( fullFileName, false ) )
		    {
                        oRobustFS.DeleteFile( fullFileName, true );
		    }
                }
            }
        }

        /// <summary>
        /// Sequence rename with remove if top folder already exists or is 
        /// missing, new folder will be missing or already exist
        /// </summary>
        /// <param name="strFromPath">Old folder path</param>
        /// <param name="strToPath">New folder path</param>
        private void RenameProfileFolder( string strFromPath, string strToPath )
        {
            // Copy and remove with IDorvolinRobustFilesystem
            // Rather than single rename with RENLETEC APIs
            DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
            using( new ComDisposer(oRobustFS) )
            {
                // Copy folder and members
                oRobustFS.CopyDirectory( strFromPath, strToPath );

                // Remove copied folder after copy
                oRobustFS.RemoveDirectory( strFromPath, true );
            }
        }

        /// <summary>
        /// Updates flag that tells if shared profile exists on server 
        /// </summary>
        private void UpdateSharedProfilesExist()
        {
            m_bSharedProfilesExist = false;
            try
            {
                DorvolinRobustFilesystem oRobustFS = new DorvolinRobustFilesystemClass();
                using( new ComDisposer(oRobustFS) )
                {
                    if( true == oRobustFS.DirectoryExists( m_strSharedProfilePath, false ) )
                    {
                        // Get shared files
                        string[] strSharedFilePaths = null;
                        // Shared profiles count as existing only if the source's shared folder
                        // holds at least one .ini file. An empty folder does not count.
                        oRobustFS.GetFiles( m_strSharedProfilePath, "*" + cm_strScanProfileExt, out strSharedFilePaths );

                        if( null != strSharedFilePaths && strSharedFilePaths.GetLength(0) > 0 )
                        {
                            m_bSharedProfilesExist = true;
                        }
                    }
                }
            }
            catch( System.UnauthorizedAccessException oEx )
            {
                LogMessage( oEx.Message, 0, 0 );
            }
            catch ( System.IO.DirectoryNotFoundException )
            {
                // do nothing
            }
        }


        /// <summary>
        /// Gets the configure scanner assembly if it is available
        /// </summary>
        private Assembly GetConfigureScannerAssembly()
        {
            // if Ascent and VRS aren't on the same drive, we have to use LoadFrom, see http://support.microsoft.com/kb/837908
            Assembly vrsScannerUIDll = null;
            if( !string.IsNullOrEmpty( m_strVRSBinaryPath ) )
            {
                string strVRSScannerUIDllPath = Path.Combine( m_strVRSBinaryPath, "ScannerConfigUI.dll" );

                try
                {
                    vrsScannerUIDll = Assembly.LoadFrom( strVRSScannerUIDllPath );
                }
                catch( System.IO.FileNotFoundException oEx )
                {
                    LogMessage( oEx.Message, 0, 0 );
                }
            }

            return vrsScannerUIDll;
        }


        /// <summary>
        /// compare two date times within 1 second buffer to avoid rounding errors 
        /// </summary>
        /// <returns>0 if equal within buffer</returns>
        private int DateTimeCompareWithBuffer( DateTime oDateTime1, DateTime oDateTime2 )
        {
            System.TimeSpan oBuffer = new TimeSpan(0, 0, 0, 1, 0);
            // Duration() makes the difference absolute, so the order of the arguments does not
            // affect the equality test.
            System.TimeSpan oStartToEndTime = oDateTime1.Subtract(oDateTime2).Duration();

            if(oStartToEndTime <= oBuffer)
            {
                return 0;
            }

            return  DateTime.Compare( oDateTime1, oDateTime2 );
        }
		 
	}
}
