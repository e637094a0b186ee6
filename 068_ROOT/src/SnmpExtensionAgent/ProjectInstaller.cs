#pragma warning disable 1591

namespace SnmpExtensionAgent
{
    using System;
    using System.Collections;
    using System.Collections.Specialized;
    using System.ComponentModel;
    using System.Configuration.Install;
    using System.Reflection;
    using System.Resources;
    using System.Security.Permissions;
    using System.Windows.Forms;
    using Galtarix.ACService.Utility;
    using Galtarix.RENLETEC.ACLicClnt;
    using Galtarix.RENLETEC.Configuration;
    using Microsoft.Win32;


    [RunInstaller(true)]
    public class ProjectInstaller : System.Configuration.Install.Installer
    {
        /// <summary>
        /// Set from the install context on each Install call; when false, messages are shown in
        /// modal dialogs, which block a silent setup.
        /// </summary>
        bool unattended;
        string agentFilePathSuffix;
        string registryValueName;
        string snmpRegistryPath;
        /// <summary>
        /// Name of the numbered value this installer added under the SNMP ExtensionAgents key; kept
        /// in the saved state under the same name.
        /// </summary>
        string agentNumber;
        Container components;

#pragma warning restore 1591
        /// <summary>
        /// Initializes a new instance of the <see cref="ProjectInstaller"/> class.
        /// </summary>
        public ProjectInstaller()
        {
            unattended = false;
            bool initialized = false;

            // Call Dispose() than re-throw an exception if the instance initialization fails.
            try
            {
                // This call is required by the Designer.
                InitializeComponent();
                
                // Initialize agent .dll file and reg value information.
                registryValueName = "Pathname";
                agentFilePathSuffix = @"\SnmpExtensionAgent.dll";
                
                snmpRegistryPath = @"SYSTEM\CurrentControlSet\Services\SNMP\Parameters\ExtensionAgents";

                // Add any initialization after the InitializeComponent() call.
                initialized = true;
            }
            finally
            {
                // Releases designer components when construction throws part way, since the caller
                // never receives the instance to dispose it. The exception still propagates.
                if (!initialized)
                {
                    base.Dispose(true);
                }
            }
        }

#pragma warning disable 1591

        /// <summary>
        /// Performs the installation.
        /// </summary>
        /// <param name="stateSaver">An idictionary of state information that is added to a saved state.</param>
        public override void Install(System.Collections.IDictionary stateSaver)
        {
            RegistryKey extensionAgentKey = null;
            StringDictionary contextParameters = null;
            ResourceManager resource = null;
            string message = null;
            int nextValue;
            AscentInfo asceninfo = null;
            string ascentDefaultFolder = null;
            string warningMsg = null;
            string registryKey = null;

            // Call base installer class first.
            base.Install(stateSaver);
            contextParameters = this.Context.Parameters;
            // Only "/unattended" (or "/unattended=true") switches dialogs off; the flag must be
            // set before any message is shown below.
            if ((contextParameters.Count > 0) && (this.Context.IsParameterTrue("unattended")))
            {
                unattended = true;
            }

            // Initialize needed resource.
            resource = new ResourceManager("SnmpExtensionAgent.SnmpExtensionAgentResources", System.Reflection.Assembly.GetAssembly(this.GetType()));

            // Get registry key for the SNMP Extension Agents list of key/value entries.
            extensionAgentKey = Registry.LocalMachine.OpenSubKey(snmpRegistryPath, true);
            if (extensionAgentKey == null)
            {
                message = resource.GetString("SnmpMissingError");
                DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum.msgTypeError, message);
                // Throwing after the message lets the installer framework roll back base.Install;
                // nothing has been written to the registry at this point.
                throw (new System.Configuration.Install.InstallException(message));
            }

            /* Add a number key with a value of the agent's registry key path.  The key number cannot be
             * the same as any other existing values so use one greater than the current value
             * count.
             */
            nextValue = extensionAgentKey.ValueCount + 1;
            // ValueCount + 1 is only a starting guess: existing names need not be a dense 1..N
            // run, so probing upward until an unused name is found keeps another agent's entry
            // from being overwritten. Example: values "1", "2", "4" give a count of 3, so "4" is
            // tried, found taken, and "5" is used.
            while (extensionAgentKey.GetValue(nextValue.ToString()) != null)
            {
                nextValue++;
            }
            agentNumber = nextValue.ToString();
            
            asceninfo = new AscentInfo();
            ascentDefaultFolder = AscentInfo.AscentHKLM;
            // The SNMP service reads each numbered value here as a registry key path to the
            // agent's own settings, so this stores the product's HKLM path rather than the dll
            // path.
            extensionAgentKey.SetValue(agentNumber, ascentDefaultFolder);
            extensionAgentKey.Close();
            
            // The chosen number is saved so Uninstall deletes exactly this value and not one added
            // by another agent later. Without it, Uninstall removes nothing from the SNMP list.
            stateSaver.Add("agentNumber", agentNumber);
            
            // Store the extension dll filepath in the registry.
            registryKey = AscentInfo.ExePath;
            registryKey = registryKey + agentFilePathSuffix;
            AscentInfo.SetRegistrySetting(registryValueName, registryKey, false);

            // A missing licence only warns; the registry entries above are already written and
            // installation still completes.
            if (!HasEnterpriseLicense())
            {
                warningMsg = resource.GetString("EnterpriseLicMissingWarning");
                DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum.msgTypeWarning, warningMsg);
            }
        }

        /// <summary>
        /// Performs the specific portion uninstall process.
        /// </summary>
        /// <param name="savedState">An IDictionary that contains the state of the computer before the installation was attempted.</param>
        public override void Uninstall(IDictionary savedState)
        {
            RegistryKey extensionAgentKey = null;
            AscentInfo ascentInfo = null;
            string pathKey = null;

            base.Uninstall(savedState);
            // Without a saved agent number neither registry value is touched, so an install that
            // failed before saving leaves Uninstall a no-op.
            if (savedState.Contains("agentNumber"))
            {
                extensionAgentKey = Registry.LocalMachine.OpenSubKey(snmpRegistryPath, true);
                agentNumber = (string)savedState["agentNumber"];
                if (extensionAgentKey != null)
                {
                    extensionAgentKey.DeleteValue(agentNumber);
                    extensionAgentKey.Close();
                }

                // Delete the extension dll filepath in the registry.
                ascentInfo = new AscentInfo();
                pathKey = AscentInfo.AscentHKLM;
                // This deletes only the "Pathname" value written by Install; the product key
                // itself is left in place.
                extensionAgentKey = Registry.LocalMachine.OpenSubKey(pathKey, true);
                extensionAgentKey.DeleteValue(registryValueName);
                extensionAgentKey.Close();
            }
        }


        /// <summary>
        /// Provides a read-only string that describes the command line parameters that can be passed to InstallUtil.exe.
        /// </summary>
        public override string HelpText
        {
            get
            {
                string installText;
                ResourceManager resource = null;

                installText = null;
                resource = new ResourceManager("SnmpExtensionAgent.SnmpExtensionAgentResources", System.Reflection.Assembly.GetAssembly(this.GetType()));

                installText = resource.GetString("unattended");
                // InstallUtil prints this text for its help option; the switch name must match the
                // "unattended" parameter tested in Install.
                string helpText = "/unattended" + "\n " + installText;
                return   helpText;
            }
        } // HelpText property



#pragma warning restore 1591
        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="Component"/> and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">
        /// True to release both managed and unmanaged resources;
        /// false to release only unmanaged resources.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            // Designer components are disposed only on the managed path; base.Dispose always runs,
            // even if disposing them throws.
            if (disposing == true)
            {
                try
                {
                    this.DisposeComponents();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }

        /// <summary>
        /// Releases the designer components.
        /// </summary>
        private void DisposeComponents()
        {
            if (components != null)
            {
                components.Dispose();
            }
        }




#pragma warning restore 1591

        /// <summary>
        /// Checks the license to determine if the enterprise receiving license is available.
        /// </summary>
        /// <returns>true if the enterprise license is available, false otherwise.</returns>
        private bool HasEnterpriseLicense()
        {
            bool licensed = true;

            // Any LicClientException from the feature check counts as unlicensed; other exceptions
            // are not caught and propagate out of Install.
            using (LicClientConnection licClient = new LicClientConnection())
            {
                licClient.Init("SnmpExtensionAgent");
                int featureID = 15;
                int params1 = 0;
                try
                {
                    licClient.CheckFeatureLicense(featureID, ref params1);
                }
                catch (LicClientException)
                {
                    licensed = false;
                }
            }

            return licensed;
        }

        /// <summary>
        /// Logs an error or warning message when unattended, otherwise displays it in a dialog.
        /// </summary>
        /// <param name="msgType">The severity level of the mesage.</param>
        /// <param name="message">The message to display.</param>
        private void DisplayErrorOrWarningMessage(ResourceMessageForm.MsgTypeEnum msgType, string message)
        {
            if (unattended)
            {
                // Unattended runs write to the install log instead, so a caller can see the error
                // or warning without a dialog.
                this.Context.LogMessage(message);
            }
            else
            {
                using (ResourceMessageForm messageForm = new ResourceMessageForm())
                {
                    // Initialize needed resource.
                    ResourceManager resource = new ResourceManager("SnmpExtensionAgent.SnmpExtensionAgentResources", Assembly.GetAssembly(this.GetType()));

                    // Set the type of error.
                    messageForm.Caption = resource.GetString("Enable");
                    if (msgType == ResourceMessageForm.MsgTypeEnum.msgTypeError)
                    {
                        messageForm.Heading = resource.GetString("ErrorHeading");
                    }
                    else
                    {
                        messageForm.Heading = resource.GetString("WarningHeading");
                    }

                    // Display the message.
                    messageForm.Message = message;
                    messageForm.ShowDialog();
                }
            }
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
           
        }

        #endregion
    }
}
