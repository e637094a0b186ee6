/*
 * Finishes a product installation by reading an INI settings file and running post-install steps
 * in a fixed order: optional scan source creation, then, unless the install type is Workstation,
 * the scan profile upgrade on upgrades, license activation, version stamping, database
 * initialization, conversion, release script registration, remote site activation and security
 * boost, and finally service installation and an optional external program. Most steps launch a
 * helper executable with arguments built from settings, then read its INI-format log for an Error
 * Status and Message. License and database steps record completion flags in a Results section of
 * the same file, so a rerun skips them. On upgrades a named global event is signalled to either
 * restart or cancel.
 */
using System;
using System.IO;
using System.ServiceProcess;
using System.Text;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Windows.Forms;
using System.Threading;
using System.Security.Principal;
using System.Security.AccessControl;
using System.Collections.Generic;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;
using Galtarix.DorvolinDb;
using Galtarix.RENLETEC.Log;
using Galtarix.ACIClient;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.ACService.Utility;
using Galtarix.Installation.Properties;

namespace Galtarix.Installation
{
    /// <summary>
    /// Holds the run-wide state: the settings file path and mode flags loaded once by Run, plus the
    /// install info and configuration objects that several steps share.
    /// </summary>
    internal class AppInitSetup
    {
        /// <summary>
        /// Password assigned to the shared configuration object before it is changed, both during
        /// database initialization and when setting the standard instance name.
        /// </summary>
        private const string cm_strDorvolinDBPassword = "<db-password>";
        /// <summary>
        /// Both event names use the Global\ prefix, so the events live in the machine-wide
        /// namespace and can be opened from other sessions.
        /// </summary>
        private const string cm_strSetDelayRestartEventName = @"Global\GaltarixCaptureRestartUtilitySet";
        private const string cm_strCancelDelayRestartEventName = @"Global\GaltarixCaptureRestartUtilityCancel";

        [DllImport("kernel32.dll")]
        internal static extern uint GetPrivateProfileSectionNames(byte[] lpszReturnBuffer,
                                                                  int nSize, string lpFileName);

        /// <summary>
        /// Copies the value, or lpDefault if the key is missing, into lpReturnedString and returns
        /// the number of characters copied, not counting the terminating null.
        /// </summary>
        [DllImport("kernel32.dll")]
        internal static extern uint GetPrivateProfileString(string lpAppName, string lpKeyName,
                                                            string lpDefault, StringBuilder lpReturnedString,
                                                            uint nSize, string lpFileName);

        /// <summary>
        /// Writes one key into the given INI file and returns false if the write fails;
        /// GetSettingString reads the value back.
        /// </summary>
        [DllImport("kernel32.dll")]
        internal static extern bool WritePrivateProfileString(string lpAppName, string lpKeyName,
                                                              string lpString, string lpFileName);

        [DllImport("AscInst.dll")]
        internal static extern void CreateScanSources();

        /// <summary>
        /// Mode flags stay false until Run reads them from the Main section; every step checks them
        /// through the read-only properties below.
        /// </summary>
        private bool m_bSilent = false;
        private bool m_bAuto = false;
        private bool m_bRemoteSite = false;
        private bool m_bUpgrade = false;

        private string SettingsFile => m_strINIFile;
        private bool SilentMode => m_bSilent;
        private bool AutoMode => m_bAuto;
        private bool RemoteSite => m_bRemoteSite;
        private bool Upgrade => m_bUpgrade;

        /// <summary>
        /// Shared source of the install folder, file version and registry settings; helper
        /// executable paths are built from its ExePath.
        /// </summary>
        private IAscentInfo m_oAscentInfo = new AscentInfo();
        /// <summary>
        /// Path of the INI file that lists services to install; Run falls back to the main settings
        /// file when ServicesIni is not set.
        /// </summary>
        private string m_strServicesIni = string.Empty;

        private String m_strINIFile = "";
        private String m_strAppTitle = "";
        /// <summary>
        /// Configuration object changed by the version, instance name and database steps through
        /// ModifyRoot and its properties.
        /// </summary>
        private DorvolinConfig m_oDorvolinConfig = new DorvolinConfig();

        /// <summary>
        /// Kept as fields so the handles stay open after Set while the signalled process reacts.
        /// </summary>
        private EventWaitHandle m_oSetDelayRestartEvent;
        private EventWaitHandle m_oCancelDelayRestartEvent;


        public AppInitSetup()
        {
            // Read once here so that FormatCaption and the dialog messages can all use the same
            // title.
            m_strAppTitle = m_oAscentInfo.GetRegistrySettingString("AppTitle", "", false);
        }

        /// <summary>
        /// Runs the whole post-install sequence from the given settings file; the order matters
        /// because the database steps rely on the version and instance values written just before
        /// them.
        /// </summary>
        public void Run(String strINIFile)
        {
            m_strINIFile = strINIFile;

            // GetSettingBool accepts only True or Yes, in any case, so values such as 1 leave
            // these flags false.
            m_bSilent = GetSettingBool(SettingsFile, "Main", "Silent");
            m_bAuto = GetSettingBool(SettingsFile, "Main", "Auto");
            m_bRemoteSite = GetSettingBool(SettingsFile, "Main", "RemoteSite");
            m_bUpgrade = GetSettingBool(SettingsFile, "Main", "Upgrade");
            // When ServicesIni is absent the services list is read from the main settings file
            // itself.
            m_strServicesIni = GetSettingString(SettingsFile, "Main", "ServicesIni", m_strINIFile);

            string strInstallationType = GetSettingString(SettingsFile, "Main", "InstallType", "");

            // Runs for every install type, including Workstation.
            VRSCreateSources();

            // Skip DB and license setup steps for Client Only installations
            if (!strInstallationType.Equals("Workstation", StringComparison.OrdinalIgnoreCase))
            {
                // Apply scan profile updates
                if (Upgrade)
                {
                    AppScanProfiles oAppScanProfiles = new AppScanProfiles();
                    oAppScanProfiles.UpgradeScanProfileFiles();
                }

                // Execute the license utility for license activation
                ActivateLicense();

                // Apply the installed version to the app config file
                ApplyCurrentVersion();

                // Execute Dbutil for fresh install or upgrade
                if (InitializeDatabase() == false)
                {
                    // On failure -- Exit without applying custom settings to the new DB
                    if (Upgrade)
                    {
                        // Tells the waiting process the upgrade did not finish. Because of the
                        // return below, the settings file is kept along with any Results flags
                        // already written.
                        m_oCancelDelayRestartEvent = CreateEventSignaler(cm_strCancelDelayRestartEventName);
                        m_oCancelDelayRestartEvent.Set();
                    }
                    return;
                }

                // Execute the database conversion utility if needed.
                ConvertDatabase();

                // Apply registry keys for installed release scripts
                RegisterDefaultReleaseScripts();

                // Activate the remote site and execute ACIRsa.exe
                ActivateRSAURL();

                // Apply settings for SQL Server security boost
                EnableSecurityBoost();
            }

            // Install and start engine services.
            InstallServices();

            // Execute an external application, if any was specified
            LaunchExternalApp();

            // For upgrades, notify the calling Galtarix Capture application to restart.
            if (Upgrade)
            {
                // Signalled only after services are installed and any external program has been
                // started.
                m_oSetDelayRestartEvent = CreateEventSignaler(cm_strSetDelayRestartEventName);
                m_oSetDelayRestartEvent.Set();
            }

            // Delete the temporary data file
            File.Delete(SettingsFile);
        }


        /// <summary>
        /// Shows an informational dialog whose message has the application title formatted into the
        /// resource text.
        /// </summary>
        internal void ShowAppInitPrompt()
        {
            MessageDialog oMessageDialog = new MessageDialog();

            oMessageDialog.Caption = FormatCaption(AppInitRes.IDS_InstallationNotFinalizedCaption);
            oMessageDialog.Message = string.Format(AppInitRes.IDS_InstallationNotFinalizedMsg, m_strAppTitle);

            oMessageDialog.ShowDialog();
        }

        /// <summary>
        /// Calls the native CreateScanSources export only when Main.CreateScanSources is True or
        /// Yes.
        /// </summary>
        protected void VRSCreateSources()
        {
            bool bCreateScanSources = GetSettingBool(SettingsFile, "Main", "CreateScanSources");

            if (bCreateScanSources)
            {
                CreateScanSources();
            }
        }

        /// <summary>
        /// Returns true at once if an earlier run recorded activation or on remote sites. Otherwise
        /// it sets license display names, runs the activation utility and judges success from its
        /// log. Success is written back as Results.LicenseActivated.
        /// </summary>
        protected bool ActivateLicense()
        {
            bool bLicenseActivated = true;

            // On upgrade, the license will already be activated -- so skip it here.
            if (GetSettingBool(SettingsFile, "Results", "LicenseActivated") == true)
            {
                return true;
            }

            // On remote sites, skip license activation and show a message to the user to activate the license after
            // the installation. Note that if we are performing an upgrade installation, we skip showing this message
            // to the users.
            if (RemoteSite)
            {
                // Upgrades and silent installs skip the reminder but still return true without
                // running the utility.
                if (!Upgrade && !SilentMode)
                {
                    // On remote sites, show a message telling the use they should activate the license later.
                    string strCaption = FormatCaption(
                        DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_RemoteSiteCaption));
                    string strMessage = string.Format(
                        DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_RemoteSiteMsg),
                        m_strAppTitle);

                    MessageDialog oMessageDialog = new MessageDialog();

                    oMessageDialog.Caption = strCaption;
                    oMessageDialog.Message = strMessage;

                    oMessageDialog.ShowDialog();
                }

                return true;
            }

            bool bCreateTrialLicense = false;

            // The utility lives in the install folder; its log path is handed over through
            // /LogFile so the result can be read back below.
            string strLicUtilPath = Path.Combine(m_oAscentInfo.ExePath, "KSALicenseUtility.exe");
            string strLogFile = Path.Combine(Path.GetTempPath(), "ACLicUtl.log");
            string strSerialNum = GetSettingString(SettingsFile, "ACLicUtl", "SerialNumber", "");
            string strProductCode = GetSettingString(SettingsFile, "ACLicUtl", "ProductCode", "");

            StringBuilder strCmdArgs = new StringBuilder();
            strCmdArgs.Append("/a");

            // Activating a trial license
            if (strSerialNum.Length > 0 && strProductCode.Length > 0)
            {
                strCmdArgs.AppendFormat(" /SerialNumber={0} /ProductCode={1}", strSerialNum, strProductCode);
                bCreateTrialLicense = true;
            }

            // No more dongles.  Show a dialog informing the user to ensure the software license is activated.
            // We do this everywhere except for Remote Sites, which has its own dialog above.
            if (bCreateTrialLicense == false && !SilentMode)
            {
                string strCaption = FormatCaption(DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_LicensingCaption));
                string strMessage = string.Format(DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_LicensingMsg), m_strAppTitle);

                MessageDialog oMessageDialog = new MessageDialog();
                oMessageDialog.Caption = strCaption;
                oMessageDialog.Message = strMessage;
                oMessageDialog.ShowDialog();
            }

            if (SilentMode) // Installer is in "quiet" mode
            {
                strCmdArgs.Append(" /q");
            }

            strCmdArgs.AppendFormat(" /LogFile=\"{0}\"", strLogFile);

            // Deleting the old log first means any log found after the run was written by this
            // run.
            if (File.Exists(strLogFile))
            {
                File.Delete(strLogFile);
            }

            //
            // Connect to the license utility COM component and update
            // some license-related properties before we call the command-line
            // license activation utility.  This replaces the older
            // ENCoreACLicUtil.ini file, which let use do these things, but is
            // no longer present in current Galtarix Capture releases.
            //
            using (LicClientConnection oACLicenseConnection = new LicClientConnection())
            {
                // The connection is disposed when the using block ends, before the utility is
                // launched.
                oACLicenseConnection.InitWithName("AppInit");

                // Replace the older ENCoreACLicUtil.ini file, which allowed us to
                // set some product names for display in the UI.  We can leverage
                // our COM interface to modify these property strings, applying
                // the equivalent of the older ENCoreACLicUtil.ini file.
                Dictionary<int, string> oLicProps = new Dictionary<int, string>
                {
                    {(int)LIC_PROPERTY.LICPROP_PRODUCT_NAME_ENT, "{ProductName} Enterprise"},
                    {(int)LIC_PROPERTY.LICPROP_PRODUCT_NAME_PAGECNT, "{ProductPrefix} PDF-Image+Text page count"},
                    {(int)LIC_PROPERTY.LICPROP_PRODUCT_NAME_PDF_COMPRESSION, "{ProductPrefix} PDF Compression"},
                    {(int)LIC_PROPERTY.LICPROP_PRODUCT_NAME_VERSION_10, "{ProductName} Version 10"}, // For old customers (not normally shown)
                    {(int)LIC_PROPERTY.LICPROP_PRODUCT_NAME_VERSION_9, "{ProductName} Version 9"},  // For old customers (not normally shown)
                    {(int)LIC_PROPERTY.LICPROP_PRODUCT_NAME_MNEMONIC_FILE, "{ProductPrefix} Product Suite Evaluation"},
                };

                foreach (KeyValuePair<int, string> property in oLicProps)
                {
                    // Each template's product tokens are replaced before the name is stored under
                    // its numeric property key.
                    oACLicenseConnection.SetLicenseName(property.Key, DorvolinResourceManager.ReplaceProductTokens(property.Value));
                }
            }

            // Execute the license activation utility.
            AppLauncher oLauncher = new AppLauncher();
            oLauncher.Message = DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_LicenseActivation);
            // Blocks until the utility exits, because its log is read immediately afterwards.
            oLauncher.Execute(
                strLicUtilPath,
                strCmdArgs.ToString(),
                true,
                !SilentMode);

            bool bLicenseUtilSuccess = false;

            // If no log was written, activation is still treated as done and no error is shown.
            if (File.Exists(strLogFile))
            {
                // A missing Status key yields the default 0; a Status that is not numeric makes
                // Int32.Parse throw.
                int nLicenseUtilStatus = GetSettingInt(strLogFile, "Error", "Status", 0);
                string strErrorMsg = GetSettingString(strLogFile, "Error", "Message", "");

                if (nLicenseUtilStatus != 0 && !SilentMode)
                {
                    string strLicActCaption = FormatCaption(AppInitRes.IDS_LicActFailedCaption);
                    string strLicActMsg = "";

                    if (bCreateTrialLicense)
                    {
                        strLicActMsg = AppInitRes.IDS_SoftwareLicActFailedMsg;
                    }
                    else
                    {
                        strLicActMsg = string.Format(
                            DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_LicActFailedMsg),
                            m_oAscentInfo.GetRegistrySettingString("Currentversion", "", false));
                    }

                    ReportError(strLicActCaption, strLicActMsg, strErrorMsg);
                    bLicenseActivated = false;
                }
                else if (nLicenseUtilStatus == 0 && strErrorMsg.CompareTo("0") == 0)
                {
                    bLicenseUtilSuccess = true;
                }

                // The log is removed after reading so the next run cannot pick up stale results.
                File.Delete(strLogFile);
            }

            if (bLicenseActivated == true)
            {
                WriteSettingBool(SettingsFile, "Results", "LicenseActivated", true);
            }

            if (bLicenseActivated == true && !bLicenseUtilSuccess && !SilentMode && !AutoMode)
            {
                string strLicActCaption = AppInitRes.IDS_LicActSuccessCaption;
                string strLicActMsg = DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_LicActSuccessMsg);
                MessageBox.Show(strLicActMsg, strLicActCaption);
            }

            return bLicenseActivated;
        }

        /// <summary>
        /// Returns true at once if DBInitialized was already recorded. Otherwise it writes the
        /// version and instance values into the configuration, runs DBUtil with /Install, checks
        /// its log, applies upgrade options, and records DBInitialized on success.
        /// </summary>
        protected bool InitializeDatabase()
        {
            bool bSuccess = true;

            if (GetSettingBool(SettingsFile, "Results", "DBInitialized") == true)
            {
                return true;
            }

            // Runs before DBUtil so the previous version and the standard instance name are
            // already in the configuration when DBUtil starts.
            ApplyPreviousVersion();
            ApplyNewStandardInstanceName();

            string strDBUtilPath = Path.Combine(m_oAscentInfo.ExePath, "DBUtil.exe");
            string strLogFile = Path.Combine(Path.GetTempPath(), "DBUtil.log");
            string strSiteName = GetSettingString(SettingsFile, "DBUtil", "SiteName", "");
            string strSiteID = GetSettingString(SettingsFile, "DBUtil", "SiteID", "");
            string strSiteGUID = GetSettingString(SettingsFile, "DBUtil", "SiteGUID", "");
            // Defaults to Standard, so a missing Configuration key passes none of the server
            // arguments below.
            string strConfiguration = GetSettingString(SettingsFile, "DBUtil", "Configuration", "Standard");
            string strServerName = GetSettingString(SettingsFile, "DBUtil", "ServerName", "");
            string strServiceName = GetSettingString(SettingsFile, "DBUtil", "ServiceName", "");
            string strDatabaseName = GetSettingString(SettingsFile, "DBUtil", "DatabaseName", "");
            string strCreateNewDatabase = GetSettingString(SettingsFile, "DBUtil", "CreateNewDatabase", "");
            string strAuthentication = GetSettingString(SettingsFile, "DBUtil", "Authentication", "");
            string strLoginID = GetSettingString(SettingsFile, "DBUtil", "LoginID", "");
            string strPassword = GetSettingString(SettingsFile, "DBUtil", "Password", "");
            string strBatchesInSqlServer = GetSettingString(SettingsFile, "DBUtil", "BatchesInSqlServer", "");

            StringBuilder strCmdArgs = new StringBuilder();
            strCmdArgs.Append("/Install");
            // For example, site name Main with ID 1 gives /Install /SiteName="Main" /SiteID=1
            // followed by the SiteGUID value.
            strCmdArgs.AppendFormat(" /SiteName=\"{0}\"", strSiteName);
            strCmdArgs.AppendFormat(" /SiteID={0}", strSiteID);
            strCmdArgs.AppendFormat(" /SiteGUID={0}", strSiteGUID);

            // Pass DB information only for non-standard SQL Server installations.
            // This information was pre-registered for standard installations.
            if (String.Compare(strConfiguration, "Standard", true) != 0)
            {
                strCmdArgs.AppendFormat(" /Configuration=\"{0}\"", strConfiguration);
                strCmdArgs.AppendFormat(" /ServerName=\"{0}\"", strServerName);
                strCmdArgs.AppendFormat(" /ServiceName=\"{0}\"", strServiceName);
                strCmdArgs.AppendFormat(" /DatabaseName=\"{0}\"", strDatabaseName);
                strCmdArgs.AppendFormat(" /CreateNewDatabase=\"{0}\"", strCreateNewDatabase);
                strCmdArgs.AppendFormat(" /Authentication=\"{0}\"", strAuthentication);
                strCmdArgs.AppendFormat(" /LoginID=\"{0}\"", strLoginID);
                strCmdArgs.AppendFormat(" /Password=\"{0}\"", strPassword);
                strCmdArgs.AppendFormat(" /BatchesInSqlServer=\"{0}\"", strBatchesInSqlServer);
            }

            if (RemoteSite)
            {
                strCmdArgs.Append(" /RemoteSite");
            }

            strCmdArgs.AppendFormat(" /LogFile=\"{0}\"", strLogFile);

            // Uses the same log file name as EnableSecurityBoost; the old copy is deleted so only
            // this run's output is read.
            if (File.Exists(strLogFile))
            {
                File.Delete(strLogFile);
            }

            AppLauncher oLauncher = new AppLauncher();
            oLauncher.Message = DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_DBInit);
            oLauncher.Execute(
                strDBUtilPath,
                strCmdArgs.ToString(),
                true,
                !SilentMode,
                ProcessWindowStyle.Normal);

            // If no log appears, bSuccess stays true and the DBInitialized flag is still written.
            if (File.Exists(strLogFile))
            {
                int nDBUtilStatus = GetSettingInt(strLogFile, "Error", "Status", 0);
                string strErrorMsg = GetSettingString(strLogFile, "Error", "Message", "");

                if (nDBUtilStatus != 0 && !SilentMode)
                {
                    string strDBInitFailedCaption =
                        FormatCaption(DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_DBInitFailedCaption));
                    string strDBInitFailedMsg =
                        string.Format(DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_DBInitFailedMsg), m_oAscentInfo.ExePath);

                    ReportError(strDBInitFailedCaption, strDBInitFailedMsg, strErrorMsg);
                    bSuccess = false;
                }

                File.Delete(strLogFile);
            }

            // These options are applied after DBUtil runs, whether or not it succeeded.
            bool bUseBatchCatMth = GetSettingBool(SettingsFile, "Upgrade", "UseBatchCatMth");
            string strSqlServerBackupFile = GetSettingString(SettingsFile, "Upgrade", "SqlServerBackupFile", "");
            m_oDorvolinConfig.Password = cm_strDorvolinDBPassword;

            // Apply keys for special cases where the old system stores anything that affects the Upgrade utility.
            if (bUseBatchCatMth == true)
            {
                m_oDorvolinConfig.UseBatchCatMth = true;
            }

            // Apply keys for Upgrade tool options that are set by InstallShield (these don't change).
            if (strSqlServerBackupFile.Length > 0)
            {
                m_oDorvolinConfig.SqlServerBackupFile = strSqlServerBackupFile;
            }

            if (bSuccess == true)
            {
                WriteSettingBool(SettingsFile, "Results", "DBInitialized", true);
            }

            return bSuccess;
        }

        /// <summary>
        /// Runs the script registration tool on the installer's INF file, waiting for it to finish,
        /// then scans its log. Every line that lacks the success text counts as an error, and the
        /// whole log is shown in one error dialog.
        /// </summary>
        protected void RegisterDefaultReleaseScripts()
        {
            string strRegAscScPath = Path.Combine(m_oAscentInfo.ExePath, "RegAscSc.exe");
            string strLogFile = Path.Combine(Path.GetTempPath(), "RegAscSc.log");

            // Expands to /f "<install folder>\AscRelSc.inf" /o "<temp>\RegAscSc.log" /n /s.
            string strCmdArgs = string.Format("/f \"{0}\\AscRelSc.inf\" /o \"{1}\" /n /s", m_oAscentInfo.ExePath, strLogFile);

            if (File.Exists(strLogFile))
            {
                File.Delete(strLogFile);
            }

            AppLauncher oLauncher = new AppLauncher();
            oLauncher.Message = DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_DBInit);
            oLauncher.Execute(
                strRegAscScPath,
                strCmdArgs,
                true,
                !SilentMode);

            if (File.Exists(strLogFile))
            {
                // Display any RegAscSc.exe errors the SI package may have encountered.
                bool bError = false;
                string strErrorMsg = "";
                using (StreamReader objReader = new StreamReader(strLogFile))
                {
                    string strLine;
                    while ((strLine = objReader.ReadLine()) != null)
                    {
                        strErrorMsg += strLine;
                        strErrorMsg += Environment.NewLine;
                        // One failing line is enough: a log with lines "x Success" and "y Failed"
                        // sets bError while still collecting both lines for display. An empty log
                        // sets no error.
                        if (!strLine.Contains(AppInitRes.IDS_Success))
                        {
                            bError = true;
                        }
                    }
                }
                if (bError && !SilentMode)
                {
                    string strCaption = FormatCaption(AppInitRes.IDS_ReleaseScriptErrorCaption);
                    string strMsg = AppInitRes.IDS_ReleaseScriptErrorMsg;
                    ReportError(strCaption, strMsg, strErrorMsg);
                }

                File.Delete(strLogFile);
            }
        }

        /// <summary>
        /// Runs Convert.exe and waits for it only when Convert.ConvertDB is set. The flag is
        /// cleared afterwards so a rerun of the same settings file does not convert again.
        /// </summary>
        protected void ConvertDatabase()
        {
            bool bConvertDB = GetSettingBool(SettingsFile, "Convert", "ConvertDB");

            if (bConvertDB == true)
            {
                string strConvertPath = Path.Combine(m_oAscentInfo.ExePath, "Convert.exe");
                string strCmdArgs = "";

                // Auto wins over Silent, giving "/a /i" or "/s /i"; with neither set the arguments
                // are " /i" with a leading space.
                if (AutoMode)
                {
                    strCmdArgs = "/a";
                }
                else if (SilentMode)
                {
                    strCmdArgs = "/s";
                }

                strCmdArgs += " /i";

                LaunchApp(strConvertPath, strCmdArgs, true);
                // Written after the converter exits, whatever its exit code.
                WriteSettingBool(SettingsFile, "Convert", "ConvertDB", false);
            }
        }

        /// <summary>
        /// When an RSA URL is configured, sets the web server credentials, checks for a central
        /// site change, activates the remote site, then starts ACIRsa.exe without waiting. Any
        /// exception along the way is shown as an error dialog unless silent, and the client is
        /// always disposed.
        /// </summary>
        protected void ActivateRSAURL()
        {
            string strAciUtilPath = Path.Combine(m_oAscentInfo.ExePath, "ACIRsa.exe");
            string strRSAUrl = GetSettingString(SettingsFile, "RSA", "RSAUrl", "");
            string strWebServerUserName = GetSettingString(SettingsFile, "RSA", "WebServerUsername", "");
            string strWebServerPassword = GetSettingString(SettingsFile, "RSA", "WebServerPassword", "");
            GetSettingString(SettingsFile, "RSA", "StartRSA", "");

            if (strRSAUrl.Length > 0)
            {
                Client objClient = null;

                try
                {
                    objClient = new Client();
                    objClient.SetUserCredentials(strWebServerUserName, strWebServerPassword);
                    objClient.CentralSiteChangeCheck(strRSAUrl);

                    // Runs only if CentralSiteChangeCheck did not throw; an exception there skips
                    // both activation and the ACIRsa launch.
                    objClient.Activate(strRSAUrl);
                    LaunchApp(strAciUtilPath, "", false);
                }
                catch (System.Exception objException)
                {
                    if (!SilentMode)
                    {
                        string strCaption = FormatCaption(AppInitRes.IDS_RSAActivationCaption);
                        string strMsg = AppInitRes.IDS_RSAActivationMsg;
                        ReportError(strCaption, strMsg, objException.Message);
                    }
                }
                finally
                {
                    if (null != objClient)
                    {
                        objClient.Dispose();
                        objClient = null;
                    }
                }
            }
        }

        /// <summary>
        /// Runs DBUtil with /SB only when a security boost user name is set, then reports a nonzero
        /// log status. Nothing is returned, so a failure here does not stop the rest of Run.
        /// </summary>
        protected void EnableSecurityBoost()
        {
            string strDBUtilPath = Path.Combine(m_oAscentInfo.ExePath, "DBUtil.exe");
            string strLogFile = Path.Combine(Path.GetTempPath(), "DBUtil.log");
            string strSecurityBoostUsername = GetSettingString(SettingsFile, "SecurityBoost", "SecurityBoostUsername", "");
            string strSecurityBoostPassword = GetSettingString(SettingsFile, "SecurityBoost", "SecurityBoostPassword", "");
            string strSecurityBoostDomain = GetSettingString(SettingsFile, "SecurityBoost", "SecurityBoostDomain", "");

            if (strSecurityBoostUsername.Length > 0)
            {
                StringBuilder strCmdArgs = new StringBuilder();
                strCmdArgs.Append("/SB");
                // Values are added without quotes, so each is passed exactly as stored in the
                // settings file.
                strCmdArgs.AppendFormat(" /SecurityBoostUsername={0}", strSecurityBoostUsername);
                strCmdArgs.AppendFormat(" /SecurityBoostPassword={0}", strSecurityBoostPassword);
                strCmdArgs.AppendFormat(" /SecurityBoostDomain={0}", strSecurityBoostDomain);
                strCmdArgs.AppendFormat(" /LogFile=\"{0}\"", strLogFile);

                if (File.Exists(strLogFile))
                {
                    File.Delete(strLogFile);
                }

                AppLauncher oLauncher = new AppLauncher();
                oLauncher.Message = DorvolinResourceManager.ReplaceProductTokens(AppInitRes.IDS_DBInit);
                oLauncher.Execute(
                    strDBUtilPath,
                    strCmdArgs.ToString(),
                    true,
                    !SilentMode);

                if (File.Exists(strLogFile))
                {
                    int nDBUtilStatus = GetSettingInt(strLogFile, "Error", "Status", 0);
                    string strErrorMsg = GetSettingString(strLogFile, "Error", "Message", "");

                    if (nDBUtilStatus != 0 && !SilentMode)
                    {
                        string strSecurityBoostCaption = FormatCaption(AppInitRes.IDS_SecurityBoostCaption);
                        string strSecurityBoostMsg = AppInitRes.IDS_SecurityBoostMsg;
                        ReportError(strSecurityBoostCaption, strSecurityBoostMsg, strErrorMsg);
                    }

                    File.Delete(strLogFile);
                }
            }
        }

        /// <summary>
        /// Starts the configured program and returns without waiting for it or checking its exit.
        /// </summary>
        protected void LaunchExternalApp()
        {
            string strExe = GetSettingString(SettingsFile, "LaunchApp", "LaunchExe", "");
            string strArgs = GetSettingString(SettingsFile, "LaunchApp", "LaunchExeArgs", "");

            if (strExe.Length > 0)
            {
                Process objProcess = new Process();
                objProcess.StartInfo.FileName = strExe;
                objProcess.StartInfo.Arguments = strArgs;
                objProcess.Start();
            }
        }

        protected void ApplyCurrentVersion()
        {
            string strCurrentVersion = string.Format("{0}.{1}",
                                                     m_oAscentInfo.FileVersionMajor.ToString(),
                                                     m_oAscentInfo.FileVersionMinor.ToString());

            UpdateConfigFile("CurrentVersion", strCurrentVersion);
        }

        /// <summary>
        /// Leaves the configuration unchanged when no PreviousVersion is recorded.
        /// </summary>
        protected void ApplyPreviousVersion()
        {
            string strPreviousVersion = GetSettingString(SettingsFile, "Upgrade", "PreviousVersion", "");

            if (strPreviousVersion.Length > 0)
            {
                UpdateConfigFile("PreviousVersion", strPreviousVersion);
            }
        }

        protected void ApplyNewStandardInstanceName()
        {
            // Applies the SQL Server Standard instance name retrieved from the "StdInstanceName" DBUtil setting.
            // Ex: "StdInstanceName=KC_KSSE12.0"
            string strStdInstanceName = GetSettingString(SettingsFile, "DBUtil", "StdInstanceName", "");
            if (string.IsNullOrEmpty(strStdInstanceName) == false)
            {
                m_oDorvolinConfig.Password = cm_strDorvolinDBPassword;
                // Builds MACHINE\instance with the machine name upper-cased; for example, host01
                // with SQLX gives HOST01\SQLX.
                m_oDorvolinConfig.SqlStandardInstance = Environment.MachineName.ToUpper() + "\\" + strStdInstanceName;
            }
        }

        private String FormatCaption(String strCaption)
        {
            // For example, title App and caption Error give "App - Error"; an empty title gives "
            // - Error".
            return String.Format("{0} - {1}", m_strAppTitle, strCaption);
        }

        private void ReportError(String strCaption, String strDialogMessage, String strErrorMessage)
        {
            ErrorDialog oErrorDialog = new ErrorDialog();

            oErrorDialog.Caption = strCaption;
            oErrorDialog.Message = strDialogMessage;
            oErrorDialog.ErrorMessage = strErrorMessage;

            oErrorDialog.ShowDialog();
        }

        /// <summary>
        /// Returns strDefaultValue when nothing was copied, which happens both for a missing key
        /// and for a key whose value is empty. Values are limited to what fits in the 512-character
        /// buffer.
        /// </summary>
        private String GetSettingString(string strFile, string strSection, string strKeyName, string strDefaultValue)
        {
            string strValue = strDefaultValue;
            StringBuilder strBuffer = new StringBuilder(512);

            if (GetPrivateProfileString(strSection, strKeyName, strDefaultValue, strBuffer, (uint)strBuffer.Capacity, strFile) > 0)
            {
                strValue = strBuffer.ToString();
            }

            return strValue;
        }

        private int GetSettingInt(string strFile, string strSection, string strKeyName, int nDefaultValue)
        {
            string strValue = GetSettingString(strFile, strSection, strKeyName, nDefaultValue.ToString());
            // Parses whatever text was read, so a missing key yields nDefaultValue and a
            // non-numeric value throws FormatException.
            return Int32.Parse(strValue);
        }

        private bool GetSettingBool(string strFile, string strSection, string strKeyName)
        {
            bool bValue = false;
            string strValue = GetSettingString(strFile, strSection, strKeyName, "False");

            // Only True or Yes in any case gives true; a missing key reads back as the default
            // False.
            if (String.Compare(strValue, "True", true) == 0 || String.Compare(strValue, "Yes", true) == 0)
            {
                bValue = true;
            }

            return bValue;
        }

        private bool WriteSettingString(string strFile, string strSection, string strKeyName, string strValue)
        {
            return WritePrivateProfileString(strSection, strKeyName, strValue, strFile);
        }

        private bool WriteSettingBool(string strFile, string strSection, string strKeyName, bool bValue)
        {
            // Written as True or False so GetSettingBool reads it back correctly.
            return WriteSettingString(strFile, strSection, strKeyName, bValue ? "True" : "False");
        }

        /// <summary>
        /// Runs a program with the window style set to Normal and passes false where other callers
        /// pass !SilentMode. It returns whatever Execute returns.
        /// </summary>
        private int LaunchApp(string strCmdPath, string strCmdLineArgs, bool bWaitForExit)
        {
            AppLauncher oLauncher = new AppLauncher();

            return oLauncher.Execute(
                strCmdPath,
                strCmdLineArgs,
                bWaitForExit,
                false,
                ProcessWindowStyle.Normal);
        }

        private void UpdateConfigFile(string strXmlElement, string strXmlValue)
        {
            // The element name is passed to ModifyRoot unchanged, so CurrentVersion and
            // PreviousVersion become root-level entries.
            m_oDorvolinConfig.ModifyRoot(strXmlElement, strXmlValue);
        }

        private EventWaitHandle CreateEventSignaler(string strEventName)
        {
            // The rule grants the world SID full control, so processes running under other
            // accounts can open and wait on the event.
            SecurityIdentifier oEveryone = new SecurityIdentifier(
                WellKnownSidType.WorldSid,
                null);

            EventWaitHandleAccessRule oEventRule = new EventWaitHandleAccessRule(
                oEveryone,
                EventWaitHandleRights.FullControl,
                AccessControlType.Allow);

            EventWaitHandleSecurity oEventSecurity = new EventWaitHandleSecurity();
            oEventSecurity.AddAccessRule(oEventRule);

            bool bCreatedNew = false;
            // Starts non-signalled and auto-resets, so each Set releases one waiter. If the named
            // event already exists it is opened instead, bCreatedNew is false, and the security
            // argument is not applied.
            EventWaitHandle oEventSignaler = new EventWaitHandle(
                false,
                EventResetMode.AutoReset,
                strEventName, out bCreatedNew,
                oEventSecurity);

            return oEventSignaler;
        }

        /// <summary>
        /// Reads numbered entries Service1User, Service2User and so on from the services file until
        /// the first empty user value. For example, with users for services 1 and 2 only, it
        /// installs two services and stops after reading Service3User.
        /// </summary>
        private void InstallServices()
        {
            int nServiceNum = 1;
            string strUser = "";
            do
            {
                string strServiceNumName = "Service" + nServiceNum;
                // The user value alone ends the loop; a gap in the numbering stops every later
                // entry from being read.
                strUser = GetSettingString(m_strServicesIni, "Services", strServiceNumName + "User", "");
                if (!string.IsNullOrEmpty(strUser))
                {
                    string strServiceName = GetSettingString(m_strServicesIni, "Services", strServiceNumName + "Name", "");
                    string strPassword = GetSettingString(m_strServicesIni, "Services", strServiceNumName + "Password", "");
                    string strCommand = GetSettingString(m_strServicesIni, "Services", strServiceNumName + "Install", "");
                    string strCommandArgs = GetSettingString(m_strServicesIni, "Services", strServiceNumName + "InstallArgs", "");

                    InstallService(strServiceName, strCommand, strCommandArgs, strUser, strPassword);
                }

                ++nServiceNum;
            }
            while (!string.IsNullOrEmpty(strUser));
        }

        /// <summary>
        /// Does nothing when the service already exists, so existing services are neither
        /// reconfigured nor started. Otherwise it runs the install command hidden from the install
        /// folder, checks that the service now exists, sets the logon account, grants the logon
        /// right and starts it. Each failure is logged instead of thrown.
        /// </summary>
        private void InstallService(string strServiceName, string strCommand, string strCommandArgs, string strUser, string strEncryptedPassword)
        {
            WindowsService oWinService = new WindowsService(strServiceName);

            if (oWinService.FindService() == null)
            {
                AppLauncher oLauncher = new AppLauncher();
                oLauncher.Message = string.Format(AppInitRes.IDS_ServiceInstalling, strServiceName);
                // Environment variables such as %ProgramFiles% in the stored command are expanded
                // before it is launched.
                strCommand = System.Environment.ExpandEnvironmentVariables(strCommand);
                int nStatus = oLauncher.Execute(strCommand, strCommandArgs, true, !SilentMode, ProcessWindowStyle.Hidden, AscentInfo.ExePath);

                ServiceController ctrl = null;
                // The lookup is repeated only after a zero exit status; a nonzero status or a
                // service that still cannot be found logs the failure and stops here.
                if (nStatus == 0)
                    ctrl = oWinService.FindService();

                if (nStatus != 0 || (ctrl == null))
                {
                    CaptureLog csLog = new CaptureLog();
                    csLog.LogError(AppInitRes.IDS_ServiceInstallFailed, 0, 0, nStatus, 0, 0, strServiceName, "", "");
                    return;
                }

                string strPassword;
                // LocalSystem is matched in any case and passed on as a null user and password
                // rather than as an account name.
                if (strUser.Equals("LocalSystem", StringComparison.OrdinalIgnoreCase))
                {
                    strUser = null;
                    strPassword = null;
                }
                else
                {
                    ACConfigUtil acConfig = new ACConfigUtil();
                    // The stored value is converted by ACUtilExtended before it is handed to the
                    // service configuration.
                    strPassword = acConfig.ACUtilExtended(0, "<service-password-key>", strEncryptedPassword);
                }

                try
                {
                    // The order matters: the account is set before its logon right is granted, and
                    // the service starts last; an exception at any step skips the steps after it.
                    oWinService.ChangeServiceConfiguration(strUser, strPassword, strServiceName);
                    oWinService.GrantServiceLogonRight(strUser);
                    ctrl.Start();
                }
                catch (Exception e)
                {
                    CaptureLog csLog = new CaptureLog();
                    csLog.LogError(AppInitRes.IDS_ServiceConfigFailed, 0, 0, 0, 0, 0, e.Message, strServiceName, strUser);
                }
            }
        }
    }
}
