/*
 * Installs the site monitor as an automatically started Windows service and picks its account
 * during Install. The account defaults to NetworkService. The "username" and "password" install
 * parameters or the EnableServiceForm dialog can switch it to a user account. With "unattended"
 * set, no dialog is shown and warnings go to the install log. A missing Enterprise license only
 * produces a warning. Canceling the dialog still runs base.Install and then fails the install with
 * an InstallException.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Configuration.Install;
using System.IO;
using System.Windows.Forms;
using System.ServiceProcess;
using System.Text;
using System.Net;
using System.Text.RegularExpressions;
using Galtarix.ACService.Utility;
using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;

namespace Galtarix.Capture.SiteMonitorService
{
    /// <summary>
    /// This class prompts for username and password to use when running the site monitor sevice.
    /// <para>
    /// It also warns if there if no Enterprise license to use.
    /// </para>
    /// </summary>
    [RunInstaller(true)]
    public class ProjectInstaller : Installer 
    {
        /// <summary>
        /// Set only on the unattended path of Install; DisplayErrorOrWarningMessage reads it to
        /// choose between logging and a modal form, so it must be set before any warning is shown.
        /// </summary>
        private bool unattended;
        private IContainer components = null;

        private ServiceProcessInstaller serviceProcessInstaller1;
        private ServiceInstaller serviceInstaller1;

        /// <summary>
        /// Combined with AscentInfo.ExePath to give the help file path passed to the enable dialog,
        /// together with the help ID below.
        /// </summary>
        private readonly String m_cstrInstSvcHelpFileName = "InstSvc";
        private readonly int m_cInstSveHelpID = 25707;

        public ProjectInstaller() : base()
        {
            InitializeComponent();
            // The display name set in InitializeComponent holds a product token; resolving it here
            // means both the registered name and the dialog text show the real product name.
            serviceInstaller1.DisplayName = DorvolinResourceManager.ReplaceProductTokens(serviceInstaller1.DisplayName);
            //  Enable Common and Classic XP styles for the installer
            Application.EnableVisualStyles();
        }

        /// <param name="stateSaver"></param>
        public override void Install(IDictionary stateSaver)
        {
            // Checked once up front so both the unattended and the interactive branches can warn
            // without a second license query.
            bool hasEnterpriseLicense = HasEnterpriseLicense();

            serviceInstaller1.Description = DorvolinResourceManager.ReplaceProductTokens(SiteMonitorServiceResources.ServiceDescription);

            NetworkCredential credential = null;

            StringDictionary parameters = Context.Parameters;
            if (parameters.Count > 0)
            {
                if (parameters.ContainsKey("username"))
                {
                    credential = new NetworkCredential();
                    string username = parameters["username"];
                    Regex regex = new Regex(@"(\\)");
                    string[] subValues = regex.Split(username);
                    if (subValues.Length > 1)
                    {
                        credential.UserName = subValues[2];
                        credential.Domain = subValues[0];
                    }
                    else
                    {
                        credential.UserName = parameters["username"];
                    }
                }
                // A password given without a username is ignored, because no credential exists to
                // hold it.
                if (parameters.ContainsKey("password") && credential != null)
                {
                    credential.Password = parameters["password"];
                    serviceProcessInstaller1.Password = credential.Password;
                }
                if (Context.IsParameterTrue("unattended"))
                {
                    unattended = true;
                    // Here the raw "username" value, domain included, is passed to the process
                    // installer rather than the split parts. Without a username the account stays
                    // NetworkService.
                    if (parameters.ContainsKey("username"))
                    {
                        serviceProcessInstaller1.Account = ServiceAccount.User;
                        serviceProcessInstaller1.Username = parameters["username"];
                    }
                    if (!hasEnterpriseLicense)
                    {
                        DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum.Warning, SiteMonitorServiceResources.EnterpriseLicMissingWarning);
                    }
                    base.Install(stateSaver);
                    return;
                }
            }
            // show the user an info message about which account should be enabled
            EnableServiceForm enableForm = new EnableServiceForm(serviceInstaller1.DisplayName);
            enableForm.LocalOrNetworkService = EnableServiceForm.eLocalOrNetworkService.NetworkService;
            enableForm.HelpID = m_cInstSveHelpID;
            enableForm.HelpFile = System.IO.Path.Combine(AscentInfo.ExePath, m_cstrInstSvcHelpFileName);
            // Pre-fills the dialog with the credential parsed from the install parameters, if any.
            if (credential != null)
            {
                enableForm.Credential = credential;
            }
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("{0}\r\n", serviceInstaller1.DisplayName);
            sb.Append("\r\n");
            sb.AppendFormat(SiteMonitorServiceResources.ServiceResourceRequirement, AscentInfo.ServerPath);
            enableForm.ResourceRequirements = sb.ToString();
            DialogResult result = enableForm.ShowDialog();
            if (result == DialogResult.OK)
            {
                credential = enableForm.Credential;
                if (credential != null)
                {
                    // Rejoins domain and user as "Domain\\User", the form the process installer
                    // expects. If the dialog returns no credential, the NetworkService default is
                    // kept.
                    string userName = credential.UserName;
                    if (!string.IsNullOrEmpty(credential.Domain))
                        userName = credential.Domain + "\\" + credential.UserName;
                    serviceProcessInstaller1.Account = ServiceAccount.User;
                    serviceProcessInstaller1.Username = userName;
                    serviceProcessInstaller1.Password = credential.Password;
                }
                // The license warning is shown only when the dialog was accepted; on cancel the
                // install fails below instead.
                if (!hasEnterpriseLicense)
                {
                    DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum.Warning, SiteMonitorServiceResources.EnterpriseLicMissingWarning);
                }
            }
            // Runs before the cancel check, so the child installers execute even when the user
            // canceled, and the exception then fails the whole install.
            base.Install(stateSaver);
            if (result == DialogResult.Cancel)
                throw new InstallException(SiteMonitorServiceResources.DialogCancel);
        }

        /// <summary>
        /// Test if the computer has an Enterprise license.
        /// </summary>
        /// <returns>Whether the computer has an Enterprise license.</returns>
        internal static bool HasEnterpriseLicense()
        {
            // Also called by the service's OnStart. Any LicClientException counts as no license;
            // other exceptions propagate to the caller. The connection is disposed in every case,
            // and the count returned by reference is not used.
            LicClientConnection licCheck = new LicClientConnection();
            licCheck.Init("SiteMonitoringService");    // the application name is used for logging
            int licType = 15;
            int licCount = 0;
            try
            {
                // see if we have a license, reserving one if we need to
                licCheck.CheckFeatureLicense(licType, ref licCount);
            }
            catch (LicClientException)
            {
                return false;
            }
            finally
            {
                licCheck.Dispose();
            }
            return true;
        }

        /// <summary>
        /// When unattended, the message is written to the install log and no form appears.
        /// Otherwise a modal form is shown; only the error heading gets product tokens replaced.
        /// </summary>
        private void DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum msgType, string message)
        {
            if (unattended)
            {
                Context.LogMessage(message);
                return;
            }

            ResourceMessageForm messageForm = new ResourceMessageForm();
            messageForm.Caption = DorvolinResourceManager.ReplaceProductTokens(SiteMonitorServiceResources.Enable);
            if (msgType == ResourceMessageForm.MsgTypeEnum.Error)
            {
                messageForm.Heading = DorvolinResourceManager.ReplaceProductTokens(SiteMonitorServiceResources.ErrorHeading);
            }
            else
            {
                messageForm.Heading = SiteMonitorServiceResources.WarningHeading;
            }
            messageForm.Message = message;
            messageForm.ShowDialog();
        }

        /// <param name="disposing"></param>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        /// <summary>
        /// Sets the defaults that Install later overrides: NetworkService with no credentials,
        /// automatic start, and a token-bearing display name. Adding both installers to Installers
        /// is what lets base.Install register the process account and the service.
        /// </summary>
        private void InitializeComponent()
        {
            serviceProcessInstaller1 = new System.ServiceProcess.ServiceProcessInstaller();
            serviceInstaller1 = new System.ServiceProcess.ServiceInstaller();
            // 
            // serviceProcessInstaller1
            // 
            serviceProcessInstaller1.Account = ServiceAccount.NetworkService;
            serviceProcessInstaller1.Password = null;
            serviceProcessInstaller1.Username = null;
            // 
            // serviceInstaller1
            // 
            serviceInstaller1.DisplayName = "{ProductName} Site Monitor Service";
            serviceInstaller1.ServiceName = "GaltarixSiteMonitor";
            serviceInstaller1.StartType = ServiceStartMode.Automatic;
            // 
            // ProjectInstaller
            // 
            this.Installers.AddRange(new Installer[] {
            serviceProcessInstaller1,
            serviceInstaller1});

        }
    }
}
