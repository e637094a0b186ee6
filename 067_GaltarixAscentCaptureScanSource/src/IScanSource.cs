/*
 * Declares a COM-visible contract for a scan source: naming the source and profile, reading
 * profile paths, tracking whether the source was modified, showing profile dialogs, and copying
 * shared profiles and their folder date stamps between folders. It holds no implementation, so
 * callers depend only on these signatures.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.ScanSource
{
    /// <summary>
    /// COM clients identify this interface by this fixed identifier, so it must stay unchanged
    /// while the member layout stays the same.
    /// </summary>
    [Guid("00786F63-792E-425d-B3F1-2EB96B261169")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IScanSource
    {
        /// <summary>
        /// Declared directly on the interface so that it appears among this interface's own COM
        /// members.
        /// </summary>
        void Dispose();

        string SourceName
        {
            get;
            set;
        }

        string ProfileName
        {
            get;
            set;
        }

        string ScanProfilePath
        {
            get;
        }

        string VRSProfilePath
        {
            get;
        }

        bool SourceIsModified
        {
            get;
            set;
        }

        bool SourceProfilesAreShared
        {
            get;
        }

        bool ShowAddScannerDialog();
        bool ShowLoadProfileDialog();
        bool ShowSaveProfileDialog();
        bool ShowDeleteProfileDialog();
        bool SaveProfilesAsShared();
        bool RevertToSharedProfiles();
        bool UpdateFromRemote( string strUploadFolder );
        bool ValidProfileFileExists();
        bool SpecifiedSourceIsModified( string strSourceName );
        bool SharedProfilesExist();
        bool VRSProfileNeedsToBeLoaded();
        bool SetVRSProfile();
        string GetDefaultProfile();
        void ConnectVRSProfileNotify();
        void DisconnectVRSProfileNotify();
        bool AddScannerDialogAvailable();
        void SetVRSLocation( string strVRSLocation );
        string GetSharedProfileXMLString();
        int CompareProfileFolderDateTime( string strDateTime1, string strDateTime2 );
        string CopySourceProfilesForTransfer( string strScanSourceFolderName );
        string GetProfileFolderModifiedDateTime( string strFolder );
        bool SetProfileFolderModifiedDateTime( string strFolder, string strDateTime );
        string GetProfileFolderTransferDateTime( string strFolder );
        bool SetProfileFolderTransferDateTime( string strFolder, string strDateTime );
        bool CopySharedProfileFolders( string strTargetFolder );
        bool CopySharedProfileFolder( string strProfileFolder, string strTargetFolder, bool bIncludeXML );
        bool SaveSharedProfileXMLFromString( string strXML, string strTargetFolder );
    }
}
