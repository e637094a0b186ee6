using System;
using System.IO;
using System.Diagnostics;
using System.Net;
using System.Resources;
using System.Security.Principal;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using Galtarix.RENLETEC.Log;
using Galtarix.ACService.Utility;
using Galtarix.ACService.Interface;

namespace Galtarix.ACService.Installation
{
	/// <summary>
	/// Installs, enables, disables and restarts service components
	/// </summary>
	class InstSvc
	{
		/// <summary>
		/// Locale specific messages used by the component
		/// </summary>
        private ACSvcUtlRes m_oACSvcUtlRes = new ACSvcUtlRes();
		/// <summary>
		/// Flag to skip resource validation
		/// </summary>
		private bool m_bSkipResourceValidation = false;
		/// <summary>
		/// Keyword isolating the component being installed/enabled
		/// </summary>
		private string m_strServiceKey;
		/// <summary>
		/// Override username to be used for impersonation
		/// </summary>
		private string m_strUserName;
		/// <summary>
		/// Override password to be used for impersonation
		/// </summary>
		private string m_strPassword;
		/// <summary>
		/// Override domain to be used for impersonation
		/// </summary>
		private string m_strDomain;
		/// <summary>
		/// Filespec of file beneath which messages should be written
		/// </summary>
		private string m_strOutFile;
		/// <summary>
		/// Flag to skip updating configuration files
		/// </summary>
		private bool m_bUpdateConfigFile = true;

		/// <summary>
		/// Initializes local field data
		/// </summary>
		public InstSvc()
		{
		}

		/// <summary>
		/// Signature shared by every command the parser can select. The returned int becomes the
		/// process exit code from Main, 0 for success and -1 for a reported error.
		/// </summary>
		delegate int InstallActionDelegate();
		/// <summary>
		/// Defers a command-line error until the chosen action runs, so the message goes through
		/// the same display path as other failures and Main still returns -1.
		/// </summary>
		class ParameterError
		{
			string m_strMessage;
			
			public ParameterError(string strMessage)
			{
				m_strMessage = strMessage;
			}
			
			public int DisplayMessage()
			{
				UserInterface.GetUI().DisplayMessage(m_strMessage);
				return -1;
			}
		};

		/// <summary>
		/// Entry point
		/// </summary>
		/// <param name="args">command line arguments</param>
		/// <returns>integer value indicating any error condition</returns>
		[STAThread]
		static int Main(string[] args)
		{
			// Enable XP theme display
			Application.EnableVisualStyles();
			// Instantiate application object
			InstSvc installService = new InstSvc();

			// Let WinForms infrastructure know which object 
			// can handle ThreadException
			Application.ThreadException +=
				new ThreadExceptionEventHandler(installService.OnThreadException);

			// Registered before parsing so that failures during parsing or in an action reach
			// OnException. Main's own catch blocks cover only exceptions thrown by the action
			// delegate.
			AppDomain.CurrentDomain.UnhandledException +=
                                new UnhandledExceptionEventHandler(installService.OnUnhandledException);
			// Parse command line parameters
			InstallActionDelegate instAction = installService.ParseCommandLine(args);
			// Every failure here maps to -1. The separate catch blocks currently all do the same
			// thing as the general one.
			try
			{
				// Execute requested command
				return instAction();
			}
			catch (ServicesMMCOpenException oException)
			{
				Trace.WriteLine(oException.Message);
				UserInterface.GetUI().DisplayMessage(oException.Message);
				return -1;
			}
			catch (InvalidServiceKeyException oException)
			{
				Trace.WriteLine(oException.Message);
				UserInterface.GetUI().DisplayMessage(oException.Message);
				return -1;
			}
			catch (Exception oException)
			{
				Trace.WriteLine(oException.Message);
				UserInterface.GetUI().DisplayMessage(oException.Message);
				return -1;
			}
		}

        /// <summary>
        /// Handles ThreadException
        /// </summary>
        /// <param name="sender">object that raises the event</param>
        /// <param name="e">parameter to hold event arguments</param>
        void OnThreadException(object sender, System.Threading.ThreadExceptionEventArgs e)
        {
            Exception exceptionObject = e.Exception;

            OnException( exceptionObject );
        }

		/// <summary>
		/// Handles unhandled exception notification.
		/// </summary>
		/// <param name="sender">the source of the event</param>
		/// <param name="e">event arguments</param>
		void OnUnhandledException(object sender, UnhandledExceptionEventArgs e)
		{
			// ExceptionObject can be a non-Exception object, which turns this into null.
			// OnException then throws on the first member access, and its empty catch swallows
			// that.
			Exception exceptionObject = e.ExceptionObject as Exception;
			OnException( exceptionObject );
		}

        /// <summary>
        /// Stores the exception in a temporary file, and reports the exception to the user.
        /// </summary>
        /// <param name="exceptionObject">the exception object</param>
        void OnException(Exception exceptionObject)
        {
            // The outer catch swallows everything, so a failure in logging, file writing or
            // display never escapes from an exception handler.
            try
            {
                CaptureLog eventLog = new CaptureLog();
                eventLog.LogError(
                    exceptionObject.Source,
                    0,
                    0,	// uStepID
                    0,	// uBatchClassID
                    0,	// uBatchID
                    0,	// uDocumentID
                    exceptionObject.Message,
                    "",
                    exceptionObject.StackTrace);
                // The StreamWriter overwrites the file, so only the last exception reported in a
                // run is kept. It is written before the message box is shown.
                if (m_strOutFile != null && m_strOutFile.Length > 0)
                {
                    using (StreamWriter logFile = new StreamWriter(m_strOutFile))
                    {

                        logFile.WriteLine(exceptionObject.Message);
                    }
                }
                Trace.WriteLine(exceptionObject.Message);
                UserInterface.GetUI().DisplayMessage(exceptionObject.Message);
            }
            catch
            {
            }
        }
        
        private string GetParameter(string strParameter)
        {
            // A leading '/' or '-' marks a switch, so "/k" and "-K" both yield "K". Any other
            // argument gives "", which falls to the default branch in ParseCommandLine and shows
            // usage.
            if (Regex.IsMatch(strParameter, @"^[/-].*", RegexOptions.IgnoreCase))
            {
                return strParameter.Substring(1).ToUpperInvariant();
            }
            return "";
        }
	        
		/// <summary>
		/// Parse command line
		/// </summary>
		/// <param name="args">command line arguments</param>
		/// <returns>delegate to install action entry point. Never returns null.</returns>
		InstallActionDelegate ParseCommandLine(string[] args)
		{
			// Later action switches replace earlier ones. For example, "/K x /D" disables rather
			// than enables. Value switches such as /A, /P and /I only set fields.
			InstallActionDelegate installAction = null;
			for (int i = 0; i < args.Length; i++)
			{
				switch (GetParameter(args[i]))
				{
				case "K":
					// A value switch in last position has no value after it, so this returns an
					// error action instead of reading past the end of args.
					if (i == args.Length - 1)
					{
						string sMessage = string.Format(
							m_oACSvcUtlRes.GetString("InvalidSwitchK"),
							args[i]);
						return new InstallActionDelegate(new ParameterError(sMessage).DisplayMessage);
					}
					// Pre-incrementing consumes the value, so the loop does not treat it as
					// another switch.
					m_strServiceKey = args[++i];
					installAction = new InstallActionDelegate(EnableServiceAction);
					break;
				case "A":
					if (i == args.Length - 1)
					{
						string sMessage = string.Format(
							m_oACSvcUtlRes.GetString("InvalidSwitchA"),
							args[i]);
						return new InstallActionDelegate(new ParameterError(sMessage).DisplayMessage);
					}
					i++;
                    m_strUserName = args[i].Substring(args[i].LastIndexOf('\\')+1);
					if (args[i].LastIndexOf('\\') > 0)
					{
                        m_strDomain = args[i].Substring(0, args[i].LastIndexOf('\\'));
					}
					// This check also sees a domain left over from an earlier /A in the same
					// command line, because m_strDomain is never cleared.
					if (m_strDomain == null || m_strDomain == "")
					{
						string sMessage = string.Format(
							m_oACSvcUtlRes.GetString("InvalidSwitchAFormat"),
							args[i]);
						return new InstallActionDelegate(new ParameterError(sMessage).DisplayMessage);
					}
					break;
				case "P":
					if (i == args.Length - 1)
					{
						string sMessage = string.Format(
							m_oACSvcUtlRes.GetString("InvalidSwitchP"),
							args[i]);
						return new InstallActionDelegate(new ParameterError(sMessage).DisplayMessage);
					}
					m_strPassword = args[++i];
					break;
				case "D":
					installAction = new InstallActionDelegate(DisableServiceAction);
					break;
				case "U":
					installAction = new InstallActionDelegate(UninstallACServiceAction);
					break;
				case "I":
					if (i == args.Length - 1)
					{
						string sMessage = string.Format(
							m_oACSvcUtlRes.GetString("InvalidSwitchI"),
							args[i]);
						return new InstallActionDelegate(new ParameterError(sMessage).DisplayMessage);
					}
					m_strOutFile = args[++i];
					break;
				case "N":
					m_bUpdateConfigFile = false;
					break;
				case "S":
					UserInterface.GetUI().Silent = true;
					break;
				case "INSTALLONLY":
					m_bSkipResourceValidation = true;
					break;
				case "R":
					installAction = new InstallActionDelegate(RestartACServiceAction);
					break;
				default:
					// An unknown switch or a bare argument stops parsing immediately, and every
					// switch that followed it is ignored.
					return new InstallActionDelegate(DisplayUsageAction);
				}
			}
			// If no action switch appeared, for example only /S or /P, the tool shows usage.
			if (installAction == null)
			{
				installAction = new InstallActionDelegate(DisplayUsageAction);
			}
			return installAction;
		}

		/// <summary>
		/// Uninstalls the ACService
		/// </summary>
		/// <returns>zero</returns>
		int UninstallACServiceAction()
		{
			ACServiceController oServiceController = new ACServiceController();
			// A null item is passed here for uninstall, unlike the disable path, which passes the
			// item it found.
			oServiceController.ApplyChanges(null);
			return 0;
		}

		/// <summary>
		/// Restarts the ACService
		/// </summary>
		/// <returns>zero</returns>
		int RestartACServiceAction()
		{
			ACServiceController oServiceController = new ACServiceController();
			oServiceController.ReStart();
			return 0;
		}

		/// <summary>
		/// Delegate entry point for client component that wishes to enable a service
		/// component.
		/// </summary>
		/// <remarks>
		/// Supplied delegate handler overrides any user account name provided on the
		/// command line, resulting in enabling the service using EnableServiceForm
		/// </remarks>
		/// <param name="oNetworkCredential">user account credential as a result of interactive
		/// user manipulating user interface.  UserName will be null if LocalSystem is chosen for
		/// the account name.</param>
		void EnableServiceHandler(System.Net.NetworkCredential oNetworkCredential)
		{
            // The form calls this handler, so the controller and item lookup are fresh for each
            // call and do not reuse state from EnableServiceAction.
            ACServiceController oServiceController = new ACServiceController();
            ServiceInfoItem oServiceInfoItem = oServiceController.FindServiceComponent(
                m_strServiceKey,
                true);

            // A credential chosen in the dialog always replaces anything given on the command
            // line.
            if (oNetworkCredential != null)
			{
				// Override user account information with new data - whether any changes were
				// actually made will be apparent when underlying NotifyServices calls
				// back and arranges to open the services MMC.
                oServiceController.UserName = oNetworkCredential.UserName;
                oServiceController.SetPassword(oNetworkCredential.Password);
                oServiceController.Domain = oNetworkCredential.Domain;				
			}
			else
			{
				// Null indicates LocalSystem account,
				// so clear members to override any credential on command line
                oServiceController.UserName = null;
                oServiceController.SetPassword(null);
                oServiceController.Domain = null;
			}

			// If enabling fails, the component is marked disabled and those changes are applied
			// before the exception is rethrown to the form. This stops a half-enabled component
			// from being left in place.
			try
			{
                oServiceController.EnableService(oServiceInfoItem, m_bUpdateConfigFile);
			}
			catch (EnableServiceException)
			{
				// Effectively disable the component if errors are reported
                oServiceInfoItem.Enabled = false;
                oServiceController.ApplyChanges(oServiceInfoItem);

				// Re-throw exception for other handling
				throw;
			}
		}

		/// <summary>
		/// Enables a service component
		/// </summary>
		/// <returns>nonzero when errors occur, otherwise zero</returns>
		int EnableServiceAction()
		{
            // Only the silent branch can set a nonzero status. In interactive mode, errors are
            // reported by the form and the return value stays 0.
            int status = 0;
            ACServiceController oServiceController = new ACServiceController();

			// Silent mode has no dialog, so the command-line credentials go straight to the
			// controller. Only the values that were supplied are set.
			if (UserInterface.GetUI().Silent)
			{
                if (this.m_strUserName != null)
                {
                    oServiceController.UserName = m_strUserName;
                }
                if (this.m_strPassword != null)
                {
                    oServiceController.SetPassword(m_strPassword);
                }
                if (this.m_strDomain != null)
                {
                    oServiceController.Domain = this.m_strDomain;
                }

                ServiceInfoItem oServiceInfoItem = oServiceController.FindServiceComponent(
                    m_strServiceKey,
                    true);

                try
                {
                    oServiceController.EnableService(oServiceInfoItem, m_bUpdateConfigFile);
                }
                catch (EnableServiceException e)
                {
                    // An EnableServiceException with no errors counts as success. In that case the
                    // exception is swallowed and status stays 0.
                    if (e.HasErrors())
                    {
                        status = -1;
                    }
                }
            }
            else
            {
                ServiceInfoItem oServiceInfoItem = oServiceController.FindServiceComponent(
                    m_strServiceKey,
                    true);
                EnableServiceForm oEnableServiceForm = new EnableServiceForm(
                    oServiceInfoItem.ServiceInfo.DisplayName);
                oEnableServiceForm.HelpID = (int)oServiceInfoItem.ServiceInfo.HelpID;
                oEnableServiceForm.EnableServiceHandler = new EnableServiceForm.EnableServiceHandlerDelegate(EnableServiceHandler);
                oEnableServiceForm.SkipResourceValidation = m_bSkipResourceValidation;
                oEnableServiceForm.ResourceRequirements = FormatRequirementsBuffer(oServiceController, oServiceInfoItem);

                NetworkCredential credential = null;
                // The command-line credential is shown in the form only when a user name was
                // given. A password or domain given without /A is not shown.
                if (m_strUserName != null)
                {
                    // If one of the options was specified on the command line, present those values
                    // in the interface
                    credential = new NetworkCredential(m_strUserName, m_strPassword, m_strDomain);
                    oEnableServiceForm.Credential = credential;
                }
                else
                {
                    // Determine user account from service control manager so it can be
                    // displayed on the interface
                    string sAccountName;
                    string sDomain;
                    if (oServiceController.GetServiceUserAccount(
                        out sAccountName,
                        out sDomain))
                    {
                        // LocalSystem is not shown as a credential, which leaves the form to
                        // present the built-in account.
                        if (sAccountName != "LocalSystem")
                        {
                            // Present the user account from the service control manager on the interface.  Due to the problems
                            // with determining an return the actual password written as a LSA secret, we cannot offer the password
                            // to the user for editing here.  
                            string strBogusPassword = "***************";
                            credential = new NetworkCredential(
                                sAccountName,
                                strBogusPassword,
                                sDomain);
                            oEnableServiceForm.Credential = credential;
                        }
                    }
                }
                oEnableServiceForm.ShowDialog();
            }
            return status;
		}

		/// <summary>
		/// Disables the service component and all dependencies
		/// </summary>
		/// <returns>zero</returns>
		int DisableServiceAction()
		{
			ACServiceController oServiceController = new ACServiceController();
			ServiceInfoItem oItem = oServiceController.FindServiceComponent(
				m_strServiceKey,
				false);
			// FindServiceComponent was called with false, so applying this item disables it.
			oServiceController.ApplyChanges(oItem);
			UserInterface.GetUI().DisplayDisableNotification(oItem.ServiceInfo.DisplayName);
			return 0;
		}

		/// <summary>
		/// Displays the usage of this program
		/// </summary>
		/// <returns>zero</returns>
		static int DisplayUsageAction()
		{
			UserInterface.GetUI().DisplayUsage();
			return 0;
		}

		/// <summary>
		/// Formats into a string symbolic and access rights
		/// </summary>
		/// <param name="oRequiredResource">resource required by component</param>
		/// <returns>string representing resource and rights required by component</returns>
		string FormatRequiredResourceString(RequiredResource oRequiredResource)
		{
			// An access type not handled by this switch returns null, which AppendFormat writes as
			// an empty entry.
			string strRequirement = null;

			switch (oRequiredResource.RequiredAccess)
			{
				case AccessTypeEnum.atRead:
					strRequirement = oRequiredResource.ResourceName + " " + new ACSvcUtlRes().GetString("Read");
					break;
				case AccessTypeEnum.atWrite:
					strRequirement = oRequiredResource.ResourceName + " " + new ACSvcUtlRes().GetString("Write");
					break;
				case AccessTypeEnum.atReadWrite:
					strRequirement = oRequiredResource.ResourceName + " " + new ACSvcUtlRes().GetString("ReadWrite");
					break;
			}
			return strRequirement;
		}

		/// <summary>
		/// Builds a resource requirements buffer
		/// </summary>
		/// <param name="oServiceController">object that manages the component's ServiceController</param>
		/// <param name="oServiceInfoItem">component interested in resource requirements</param>
		/// <returns>resource requirements buffer</returns>
		string FormatRequirementsBuffer(ACServiceController oServiceController, ServiceInfoItem oServiceInfoItem)
		{
			StringBuilder strBuffer = new StringBuilder();

			// Layout: the component name, then one tab-indented line per required resource. If
			// other components are already enabled, a prompt follows with each of their resource
			// blocks.
			strBuffer.AppendFormat("{0}\r\n", oServiceInfoItem.ServiceInfo.DisplayName);
			if (oServiceInfoItem.ServiceInfo.RequiredResources != null && oServiceInfoItem.ServiceInfo.RequiredResources.Length > 0)
			{
				foreach (RequiredResource resource in oServiceInfoItem.ServiceInfo.RequiredResources)
				{
					strBuffer.AppendFormat("\t{0}\r\n", FormatRequiredResourceString(resource));
				}
			}
			// The list of other enabled components is added only when at least one enabled
			// component is counted for this item.
			if (oServiceController.GetEnabledServiceCount(oServiceInfoItem) >= 1)
			{
				strBuffer.Append("\r\n");
				strBuffer.AppendFormat(
					new ACSvcUtlRes().GetString("DependentResourcePrompt"),
					oServiceInfoItem.ServiceInfo.DisplayName);
				strBuffer.Append("\r\n\r\n");

				ServiceInfoItem[] items = oServiceController.GetServices();
				foreach (ServiceInfoItem item in items)
				{
					// Skip disabled services and the one we're currently resolving resources for
					if (item.Enabled && item.ServiceInfo.DisplayName != oServiceInfoItem.ServiceInfo.DisplayName)
					{
						strBuffer.AppendFormat("{0}\r\n", item.ServiceInfo.DisplayName);
						if (item.ServiceInfo.RequiredResources != null && item.ServiceInfo.RequiredResources.Length > 0)
						{
							foreach (RequiredResource resource in item.ServiceInfo.RequiredResources)
							{
								strBuffer.AppendFormat("\t{0}\r\n", FormatRequiredResourceString(resource));
							}
						}
						strBuffer.Append("\r\n");
					}
				}
			}
			return strBuffer.ToString();
		}
	}
}
