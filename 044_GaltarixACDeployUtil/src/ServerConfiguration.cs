using System;
using System.IO;
using Microsoft.Win32;
using KASBUConfiguration = Galtarix.RENLETEC.Configuration;

namespace Galtarix.ACDeployUtil
{
    // Specific configuration class: Server.
    public class ServerConfiguration : Configuration
    {
        // constructor.
        public ServerConfiguration(string[] args)
            : base(args)
        {
        }

        #region Overrides

        public override void FinishInitialization()
        {
            // The default path is a UNC share on this machine, which replaces any path given on
            // the command line.
            if (m_bDefaultFlag)
            {
                m_strServerPath = "\\\\" + m_strServerName + @"\CaptureSV";
            }

            // The target path must already exist. This runs after ValidateUserInput, so the path
            // checked is the final one.
            if (!m_bDisplayHelp && !m_bDisplayCurrent && !Directory.Exists(m_strServerPath))
            {
                throw new DorvolinACDeployUtilException(this,
                    DorvolinACDeployUtilException.ExceptionsEnum.ServerPathNotAccessible, "", m_strServerPath);
            }
        }

        // This function validates the values for each option
        // on the command line.
        public override void ValidateCommandLine(string strInputName, string strInputValue)
        {
            switch (strInputName.ToLowerInvariant())
            {
                //Command line options: 
                // ([/|-][h|?|s|default|prevserverpath:|serverpath:|sitename:|siteid:|stationid:])

                //	a. Starting '/' or '-':
                // 	b. Options.

                // MANDATORY OPTIONS:
                //  ? | h		DISPLAYS HELP
                //	default		SETS ALL STANDALONE OPTIONS TO DEFAULT SETTINGS

                // OPTIONAL OPTIONS:
                //	prevserverpath:		USED IN CONJUNCTION WITH /SERVERPATH TO UPDATE THE SETTINGS OF
                //						A PREVIOUS SETUP
                //	serverpath:			SETS THE SERVER PATH DATA MEMBER
                //	sitename:			SETS THE SITE NAME DATA MEMBER
                //	siteid:				SETS THE SITE ID DATA MEMBER
                //	stationid:			SETS THE STATION ID DATA MEMBER

                case cm_strHelpFlag: //This block of code checks to see if /h was in the command line
                    CheckFlag(strInputName, strInputValue);
                    break;
                case cm_strQuestionFlag: //This block of code checks to see if /? was in the command line
                    CheckFlag(strInputName, strInputValue);
                    break;
                case cm_strSilentFlag: //This block of code checks to see if /s was in the command line
                    CheckFlag(strInputName, strInputValue);
                    break;
                case cm_strDefaultFlag: //This block of code checks to see if /default was in the command line
                    CheckFlag(strInputName, strInputValue);
                    break;
                case cm_strPrevServerPath: //This block of code checks to see if the path is valid
                    CheckPrevServerPath(strInputName, strInputValue);
                    break;
                case cm_strPathParam: //This block of code checks to see if the path is valid
                    CheckServerPath(strInputName, strInputValue);
                    break;
                case cm_strSiteParam: //This block of code checks to see if the Site Name is valid
                    CheckSiteName(strInputName, strInputValue);
                    break;
                case cm_strSiteIDParam: //This block of code checks to see if the Site ID is valid
                    CheckSiteID(strInputName, strInputValue);
                    break;
                case cm_strStationParam: //This block of code checks to see is StationID is valid
                    CheckStationID(strInputName, strInputValue);
                    break;
                case cm_strBatchNotificationServerParam:
                    // Batch notification server only applies to other configurations; the server
                    // configuration rejects it.
                    throw new DorvolinACDeployUtilException(this,
                        DorvolinACDeployUtilException.ExceptionsEnum.InvalidParameterForConfiguration, "", strInputName);
                default:
                    throw new DorvolinACDeployUtilException(this,
                        DorvolinACDeployUtilException.ExceptionsEnum.UnknownParameter, "", strInputName);
            }
        }

        // write out the reg key.
        public override void MakeChanges()
        {
            // 1. If not silent, display the correct message depending on the user input.
            //  (a) Display current
            //  (b) Display help
            if (!m_bRunSilent)
            {
                DisplayTitleBlock();

                if (m_bDisplayHelp)
                {
                    DisplayHelp();
                    return;
                }

                if (m_bDisplayCurrent)
                {
                    // The site name and ID are not kept in the registry, so the database is read
                    // just for display.
                    UpdateSiteDefaultsFromDB();
                    DisplayResults();
                    return;
                }
            }

            // 2. Do the actual work.
            if (!m_bDisplayHelp)
            {
                // A silent run with only "/s" changes nothing. A single non-silent argument, or
                // anything with more arguments, applies all changes.
                if (m_nArgCount != 1 || !m_bRunSilent)
                {
                    // The installer paths are rewritten first, while AscentInfo still returns the
                    // old server path that UpdateServerRegistry will overwrite.
                    UpdateKCWindowsInstallerRegistry();
                    UpdateServerRegistry();
                    UpdateACConfig();
                    UpdateKSALRegistryEntries();
                    // The database update runs after the config and licensing changes, so a
                    // failure here leaves those earlier changes applied.
                    UpdateDB();

                    string strStatIDPath = Path.Combine(m_strServerPath, cm_strStatID);

                    // Any existing StationID folder is removed before it is created again.
                    if (Directory.Exists(strStatIDPath))
                    {
                        Directory.Delete(strStatIDPath,
                            recursive: true);
                    }

                    Directory.CreateDirectory(strStatIDPath);

                    strStatIDPath = Path.Combine(strStatIDPath, m_strStationID);

                    // An empty file named after the station ID marks the station. The returned
                    // stream is not disposed, so the file stays open until finalized.
                    File.Create(strStatIDPath);
                }

            }

            // 3. If not silent, display the correct message depending on the user input.
            //  (a) Display everything was successful
            if (!m_bRunSilent)
            {
                DisplayResults();
            }
        }

        #endregion

        #region Helper Functions

        /// <summary>
        /// This function updates the current settings into the server registry and Server folder.
        /// </summary>
        private void UpdateServerRegistry()
        {
            // Call the correct base class methods to handle access to the registry
            base.UpdateRegistry();

            string strRegKey = @"Software\Galtarix Image Products\Ascent Capture Server";
            string strRegKeyDataMember = cm_strServPath;
            WriteRegKey(strRegKey, strRegKeyDataMember, m_strServerPath);
        }

        /// <summary>
        /// This function updates the Galtarix Capture Windows Installer Path in the registry if the Server path has changed.
        /// This will attempt to update the install paths of all Galtarix Capture components.
        /// </summary>
        private void UpdateKCWindowsInstallerRegistry()
        {
            string strNewServerPath = m_strServerPath;
            bool previousServerPathEntered = false;
            string oldServerPath = System.String.Empty;
            
            // If we know the old server path, then use that to modify the installer sections
            if (!System.String.IsNullOrEmpty(m_strPrevServerPath))
            {
                
                oldServerPath = m_strPrevServerPath;
                previousServerPathEntered = true;
            }
            else
            {
                // Get the Old ascent server path
                KASBUConfiguration.IAscentInfo ascentInfo = new KASBUConfiguration.AscentInfo();
                oldServerPath = ascentInfo.ServerPath;
            }

            // Both paths get a trailing backslash so the prefix match cannot hit a sibling folder.
            // For example "\\a\cap" would otherwise match "\\a\capture".
            if (!oldServerPath.EndsWith("\\"))
            {
                oldServerPath = oldServerPath + "\\";
            }

            if (!strNewServerPath.EndsWith("\\"))
            {
                strNewServerPath = strNewServerPath + "\\";
            }

            // If we are using the same code and already know the old install, we can just exit here
            if (oldServerPath.Equals(strNewServerPath, StringComparison.CurrentCultureIgnoreCase))
            {
                return;
            }

            /* We need to open all of the user installer subdirs because Galtarix Capture Remote Services writes theirs in there as well. 
             * We open up the user data then go through the registry sub keys 
             * to change the component directories only. */
            string azUserInstPath = @"Software\Microsoft\Windows\CurrentVersion\Installer\UserData";
            string azComponents = @"Components";
            // Bool so warn if we did not find any install sections to update
            bool installFixNotNeeded = true;
            // For each user install path we need to open up and check the components sections
            RegistryKey userRoot = Registry.LocalMachine.OpenSubKey(azUserInstPath, true);
            if (userRoot != null)
            {
                foreach (String instPath in userRoot.GetSubKeyNames())
                {
                    RegistryKey instComps = userRoot.OpenSubKey(instPath + "\\" + azComponents, true);
                    if (instComps != null)
                    {
                        foreach (String compKey in instComps.GetSubKeyNames())
                        {
                            RegistryKey compRegKey = instComps.OpenSubKey(compKey, true);
                            if (instComps != null)
                            {
                                String[] allValues = compRegKey.GetValueNames();
                                foreach (String value in allValues)
                                {
                                    // Throws if a value's data is null.
                                    String valuedata = compRegKey.GetValue(value).ToString();
                                    if (valuedata.StartsWith(oldServerPath, StringComparison.CurrentCultureIgnoreCase))
                                    {
                                        installFixNotNeeded = false;
                                        valuedata = compRegKey.GetValue(value).ToString();
                                        // The matched prefix is replaced whatever its letter case.
                                        string newValData = strNewServerPath + valuedata.Substring(oldServerPath.Length);
                                        compRegKey.SetValue(value, newValData);
                                    }
                                }
                                compRegKey.Close();
                            }
                        }
                        instComps.Close();
                    }
                }
                userRoot.Close();
            }
            if(installFixNotNeeded) {
                // Stream error if we did not fix any installer entries
                if (previousServerPathEntered)
                {
                    DorvolinACDeployUtilRes strErrors = new DorvolinACDeployUtilRes();
                    System.Console.Error.WriteLine(strErrors.GetString(strErrors.cm_strPrevServPathNotFound), oldServerPath);
                    System.Console.Error.WriteLine("");
                }
            }
        }

        /// <summary>
        /// The function writes to the console containing the correct usage information.
        /// </summary>
        private void DisplayHelp()
        {
            DorvolinACDeployUtilRes rm = new DorvolinACDeployUtilRes();

            // Usage message
            Console.Out.WriteLine(rm.GetString(rm.cm_strUsage));
            Console.Out.WriteLine(rm.GetString(rm.cm_strServerDefault));
            Console.Out.WriteLine("");
            Console.Out.WriteLine(rm.GetString(rm.cm_strHelpServCfg), cm_strNewLine);
            Console.Out.WriteLine("");

            Console.Out.WriteLine(rm.GetString(rm.cm_strNoArgs));
            Console.Out.WriteLine(rm.GetString(rm.cm_strHelpFlag));
            Console.Out.WriteLine(rm.GetString(rm.cm_strSilentFlag));
            Console.Out.WriteLine(rm.GetString(rm.cm_strDefaultFlag));

            Console.Out.WriteLine(rm.GetString(rm.cm_strUsageServPath));
            Console.Out.WriteLine(rm.GetString(rm.cm_strUsageSiteName));
            Console.Out.WriteLine(rm.GetString(rm.cm_strUsageSiteID));
            Console.Out.WriteLine(rm.GetString(rm.cm_strUsageStationID));
            // This format string takes two newline arguments.
            Console.Out.WriteLine(rm.GetString(rm.cm_strUsagePrevServPath), Environment.NewLine,
                Environment.NewLine);
            Console.Out.WriteLine("");

            Console.Out.WriteLine(rm.GetString(rm.cm_strDefaultValues));
            Console.Out.WriteLine(rm.GetString(rm.cm_strDefaultServPath1));
            Console.Out.WriteLine(rm.GetString(rm.cm_strDefaultSiteName));
            Console.Out.WriteLine(rm.GetString(rm.cm_strDefaultSiteID));
            Console.Out.WriteLine(rm.GetString(rm.cm_strDefaultStationID));
        }

        /// <summary>
        /// This function writes to the console after the reg key has been written out.
        /// </summary>
        private void DisplayResults()
        {
            DorvolinACDeployUtilRes rm = new DorvolinACDeployUtilRes();

            if (m_bDisplayCurrent)
            {
                Console.Out.WriteLine(rm.GetString(rm.cm_strDetectedServ) + cm_strNewLine);
                Console.Out.WriteLine(rm.GetString(rm.cm_strCurVal));
            }
            else
            {
                Console.Out.WriteLine(rm.GetString(rm.cm_strNewServComplete) + cm_strNewLine);
                Console.Out.WriteLine(rm.GetString(rm.cm_strNewVal));
            }
            // These are the in-memory values, which are the new values after MakeChanges or the
            // current ones in display mode.
            Console.Out.WriteLine(rm.GetString(rm.cm_strNewServPath), m_strServerPath);
            Console.Out.WriteLine(rm.GetString(rm.cm_strNewSiteName), m_strSiteName);
            Console.Out.WriteLine(rm.GetString(rm.cm_strNewSiteID), m_nSiteID.ToString());
            Console.Out.WriteLine(rm.GetString(rm.cm_strNewStationID), m_strStationID);
        }

        #endregion
    }
}
