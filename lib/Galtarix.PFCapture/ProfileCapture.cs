using System;
using System.Windows.Forms;
using Galtarix.PrivateProfileData;

namespace Galtarix.PFCapture
{
    /// <summary>
    /// The rights tables of the user profiles (ProfileRightItem.TableType). Parts spell the same table
    /// differently; such names are aliases of one value.
    /// </summary>
    public enum TableType
    {
        /// <summary>Module rights: the items are module IDs ("1" Administration, "6" Report Viewer, ...).</summary>
        tbPROFILE = 1,
        PFRIGHTS_RTCAPT = 1,
        /// <summary>Batch classes: table rights (ProfileRight) and one item per batch class name.</summary>
        ttBatchClass = 2,
        /// <summary>Document classes: table rights (ProfileRight).</summary>
        kDocumentTable = 3,
    }

    /// <summary>Rights on a whole table (the item ID of HasRight, as its number).</summary>
    public enum ProfileRight
    {
        prViewTable = 1,
        kProfileAdmin = 2,
    }

    /// <summary>
    /// Login and rights checks of a capture program. With SharedUserProfileModel (the default) every
    /// ProfileCapture of the process shares one login, which the last Dispose logs out; otherwise
    /// the object has a login of its own.
    /// </summary>
    public class ProfileCapture : IDisposable
    {
        private static readonly object sm_oLock = new object();
        private static ProfileData sm_oShared;
        private static int sm_nShared;

        private ProfileData m_oProfile;
        private bool m_bShared;

        public bool SharedUserProfileModel { get; set; } = true;

        /// <summary>Lets ValidateUser with no user ID log in the account this program runs under, when the profiles allow single sign-on.</summary>
        public bool EnableSingleSignOn { get; set; }

        /// <summary>True when the last ValidateUser ended by Cancel in the login dialog.</summary>
        public bool CanceledByUser { get; private set; }

        public void InitProfileCapture()
        {
            m_bShared = SharedUserProfileModel;
            if (!m_bShared)
            {
                m_oProfile = new ProfileData();
                m_oProfile.InitProfileData();
                return;
            }
            lock (sm_oLock)
            {
                if (sm_oShared == null)
                {
                    ProfileData oProfile = new ProfileData();
                    oProfile.InitProfileData();
                    sm_oShared = oProfile;
                }
                sm_nShared++;
                m_oProfile = sm_oShared;
            }
        }

        /// <summary>False when user profiles are turned off: then everyone may do everything.</summary>
        public bool RequiresLogin()
        {
            return m_oProfile.EnableUserProfiles;
        }

        /// <summary>
        /// Logs in with the given user ID and password. When they do not pass (or none is given) and
        /// bShowDialog is true, the login dialog asks until a valid login or Cancel.
        /// </summary>
        public bool ValidateUser(bool bShowDialog, string strUserID, string strPassword = "")
        {
            CanceledByUser = false;
            if (!RequiresLogin())
                return m_oProfile.ValidateUser(strUserID ?? "", strPassword ?? "");
            if (m_bShared && string.IsNullOrEmpty(strUserID) && m_oProfile.IsCurrentlyLoggedin)
                return true;
            if ((!string.IsNullOrEmpty(strUserID) || (EnableSingleSignOn && m_oProfile.EnableSingleSignOn))
                && m_oProfile.ValidateUser(strUserID ?? "", strPassword ?? ""))
                return true;
            if (!bShowDialog)
                return false;
            using (LoginForm frmLogin = new LoginForm(m_oProfile, strUserID))
            {
                CanceledByUser = frmLogin.ShowDialog() != DialogResult.OK;
            }
            return !CanceledByUser;
        }

        /// <summary>Whether the logged-in user has the right on the item strRightID of the table.</summary>
        public bool HasRight(TableType eTableType, string strRightID)
        {
            return m_oProfile.HasRight((int)eTableType, strRightID);
        }

        public void Dispose()
        {
            if (m_oProfile == null)
                return;
            lock (sm_oLock)
            {
                if (!m_bShared || --sm_nShared == 0)
                {
                    m_oProfile.Logout();
                    m_oProfile.Dispose();
                    if (m_bShared)
                        sm_oShared = null;
                }
            }
            m_oProfile = null;
        }
    }
}
