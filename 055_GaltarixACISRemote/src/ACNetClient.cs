/*
 * Defines the COM contract for a client that talks to a remote site over the network, plus a small
 * enum of numeric file-retrieval codes. The interface groups connection and identity properties,
 * credential calls, file download and upload, batch download tracking, activation exchanges and
 * last-error properties, but holds no logic itself. COM callers reach every member through the
 * fixed interface GUID.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Collections;
using Galtarix.ACIS.ACISInterface;

namespace Galtarix.ACIS.Remote
{
    /// <summary>
    /// Type def to indicate the return value on FileGet call
    /// </summary>
    [ComVisible(true),
    Guid("4367833C-EE5E-32B7-829B-3EEAB4BACDF7")]
    public enum FileGetStatusEnum
    {
        /// <summary>
        /// Explicit values matter because COM callers see plain integers, so changing them alters
        /// what existing clients receive.
        /// </summary>
        Retrieved = 0,
        UnChanged = 2
    }
    /// <summary>
    /// Being dual, the interface serves both early-bound vtable calls and late-bound IDispatch
    /// calls; since COM clients bind to the fixed GUID and member layout, reordering, removing or
    /// changing members breaks already compiled callers.
    /// </summary>
    [ComVisible(true),
    InterfaceType(ComInterfaceType.InterfaceIsDual),
    Guid("2A66BEF9-5895-4c44-9E62-91214E91E993")]
    public interface IACINetworkClient
    {
        #region Properties

        string URL
        {
            get;
            set;
        }

        string SiteName
        {
            get;
            set;
        }

        /// <summary>
        /// Returns the Guid of the remote site.
        /// </summary>
        string SiteGuid
        {
            get;
            set;
        }

        int SiteID
        {
            get;
            set;
        }

        string StationID
        {
            get;
            set;
        }

        string ACVersion
        {
            get;
            set;
        }

        int BatchCatSchemaVersion
        {
            get;
            set;
        }

        int BatchSchemaVersion
        {
            get;
            set;
        }

        string RemoteSiteCulture
        {
            get;
            set;
        }

        /// <summary>
        /// Host has only a getter here, so COM callers cannot set it through this interface.
        /// </summary>
        string Host
        {
            get;
        }

        string UserName
        {
            get;
            set;
        }

        string Password
        {
            get;
            set;
        }
        #endregion

        void UserAccountInfo(
            string UserName,
            string Password);

        int GetFile(string strRelativeRemoteFileURL, string strLocalFile, string strTimeLocalFile);

        int GetFileFromPath(string strPath, string strRelativeFilePath, string strLocalFile, string strTimeLocalFile);

        int GetTidStatus(string strTid);

        int Action(int nActionID, string strTid, int nPriority, bool bInteractive, int nFileCacheID, ACIBatchRecord oBatchRec);
             
        bool ValidateURL(string strURL);

        void ResetConnection();

        string LastDllError
        {
            get;
        }

        bool ChangeUser(string strUserID, string strOldPassword, string strNewPassword);

        int GetFileCacheID(int nFileCacheID);

        /// <summary>
        /// nChallenge is passed by reference, so COM marshals it both in and out and the caller's
        /// variable may be changed by the call.
        /// </summary>
        string UseVolumeActivations(string strOldActivation, string strNewActivation, ref int nChallenge);

        string GetFeatureActivation(ref int nChallenge);

        IACIProperties GetAdminData(int nAcisAdminRevision);

        IACIRemoteInfo GetCentralSiteInfo(string strURL);

        string UseVolumeActivationsAtNewSite(string strUrl, 
            string strOldActivation, string strNewActivation, 
            ref int nChallenge);

        int LastHttpError
        {
            get;
        }

        string Lookup(string strCustomStorage, string strIndexValue);

        IACIProperties GetBatchesToDownload();

        IACIProperties GetBatchProperties(string strBatchGUID, bool bWantSetupData);

        void UpdateBatchDownloadStatus(string strBatchGUID, InProgressStateEnum eStatus);

        void NotifyBatchRemotelyDeleted(string strBatchGUID);

        bool HasPublishedBatchDef(string strBatchDefGUID);

        void FilePut(string strSourceFile, string strTransactionGUID, int nFileCacheID, bool bDialogsVisible);

        /// <summary>
        /// A non-generic ArrayList is used since COM cannot expose generic types; its elements are
        /// untyped, so nothing here fixes what each entry holds.
        /// </summary>
        void FilesPut(ArrayList oFileList, string strTransactionGUID, int nFileCacheID, bool bDialogVisible);

        int GetWebServerComponentVersion();

        bool ShowAuthDialog(Int32 nHwndParent);

        int GetScanProfileFiles(string strScanSourceFolderName, string strLocalFolderPath);

        void UpdateLastDownloadComplete(string strStatus);
    }
}
