/*
 * Collects command-line options and the current deployment settings for an installation, validates
 * them, and writes them to the registry, an XML configuration file, the site database and the
 * local folder layout. The constructor scans the raw arguments for the silent and help switches
 * and treats a run with no arguments as a request to display current values. ValidateUserInput
 * then loads the current settings, passes each argument through ReadInCommandLine to the virtual
 * ValidateCommandLine (which subclasses map onto the Check* setters), clears values for the
 * default switch, and fills in the remaining defaults. FinishInitialization and MakeChanges are
 * virtual hooks, and the protected Update* helpers persist the shared m_ fields that each stage
 * reads and overwrites in turn.
 */
using System;
using Galtarix.AbsDB;
using Galtarix.IKdoLib;
using Galtarix.ACConfiguration;
using KASBUConfiguration = Galtarix.RENLETEC.Configuration;
using KASBUError = Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Xml;
using System.IO;
using System.Text.RegularExpressions;
using Microsoft.Win32;
using System.Diagnostics;
using Galtarix.APLog;
using System.Reflection;
using System.Collections;

namespace Galtarix.ACDeployUtil
{
    public class Configuration
    {
        /// <summary>
        /// Switch names as typed after the leading '/' or '-'. CheckForOption compares ignoring
        /// case and CheckFlag lowercases its input first, so these must stay lowercase.
        /// </summary>
        protected const string cm_strSilentFlag = "s";
        protected const string cm_strQuestionFlag = "?";
        protected const string cm_strHelpFlag = "h";
        protected const string cm_strDefaultFlag = "default";
        protected const string cm_strPrevServerPath = "prevserverpath";
        protected const string cm_strPathParam = "serverpath";
        protected const string cm_strSiteParam = "sitename";
        protected const string cm_strSiteIDParam = "siteid";
        protected const string cm_strStationParam = "stationid";
        protected const string cm_strBatchNotificationServerParam = "batchnotificationservername";
        /// <summary>
        /// Registry value names written by UpdateRegistry; cm_strDefSiteGUID is also the Queue
        /// column that UpdateDB rewrites.
        /// </summary>
        protected readonly string cm_strServPath = "ServerPath";
        protected readonly string cm_strStatID = "StationID";
        protected readonly string cm_strDefSiteGUID = "SiteGUID";
        protected readonly string cm_strNewLine = Environment.NewLine;

        protected readonly string cm_strServerPassword = "<database-activation-password>";

        /// <summary>
        /// cm_bUseHKLocalMachine is passed as the last argument of every SetRegistrySetting call in
        /// UpdateRegistry.
        /// </summary>
        protected const bool cm_bRecursive = true;
        protected const bool cm_bWriteable = true;
        protected const bool cm_bUseHKLocalMachine = false;

        protected string[] m_strArgs;

        protected string m_strServerPath;
        protected string m_strPrevServerPath;
        protected string m_strSiteName;
        /// <summary>
        /// -1 means no site ID has been set yet. UpdateSiteDefaultsFromDB, UpdateDB and
        /// SetDefaultValues test for this sentinel before supplying a value.
        /// </summary>
        protected int m_nSiteID = -1;
        protected string m_strStationID;
        protected string m_strOldStationID;
        /// <summary>
        /// Used as the default station ID and site name, and as the host written into the
        /// configuration file and the license UNC path.
        /// </summary>
        protected string m_strServerName = Environment.MachineName;
        /// <summary>
        /// A new braced GUID for each instance. UpdateDB writes it to the site record and to every
        /// Queue row that carried the old GUID, so each run that updates the database assigns a new
        /// site GUID.
        /// </summary>
        protected string m_strSiteGUID = "{" + Guid.NewGuid().ToString() + "}";

        /// <summary>
        /// m_bDisplayCurrent is set only when there are no arguments; m_bDefaultFlag is set only by
        /// CheckFlag while the command line is parsed.
        /// </summary>
        protected bool m_bDisplayCurrent;
        protected bool m_bDisplayHelp;
        protected bool m_bRunSilent;
        protected bool m_bDefaultFlag;

        protected string m_strExePath;
        protected string m_strLocalPath;
        protected string m_strBatchNotificationServerName;

        protected int m_nArgCount;

        /// <summary>
        /// Help and silent are detected from the raw arguments before any parsing, so
        /// ValidateUserInput can stop for help without rejecting the other arguments.
        /// </summary>
        public Configuration(string[] args)
        {
            m_strArgs = args;
            m_bRunSilent = CheckForOption(m_strArgs, cm_strSilentFlag);
            m_bDisplayHelp = (CheckForOption(m_strArgs, cm_strQuestionFlag) || CheckForOption(m_strArgs, cm_strHelpFlag));
            m_nArgCount = args.Length;
            // With no arguments the run only shows the current values and changes nothing.
            if (m_nArgCount == 0)
            {
                m_bDisplayCurrent = true;
            }
        }

        /// <summary>
        /// Empty in the base class; subclasses override it.
        /// </summary>
        public virtual void FinishInitialization()
        {
        }

        // validate input 
        public void ValidateUserInput()
        {
            // First, we are going to set the values for everything
            // based on the command line

            // If we just need to display the help, return.
            if (m_bDisplayHelp)
            {
                // Help skips loading and parsing entirely, so a malformed argument given together
                // with /? raises no error.
                return;
            }

            // Second, read in the current settings.
            GetCurrentSettings();

            // Now all fields are filled in...correcting for command line
            ReadInCommandLine();

            // If the -default flag was specified, we need to reinitialize all of 
            // the local variables
            if (m_bDefaultFlag)
            {
                // This runs after parsing, so /default also discards values given on the command
                // line; SetDefaultValues then supplies defaults for the cleared fields.
                ReinitializeVariables();
            }

            // Now, check all fields and set all default fields
            SetDefaultValues();
        }

        // all command line options are process and checked in this function
        protected void ReadInCommandLine()
        {
            // Each argument is checked in order and the first bad one throws, so later arguments
            // are not applied.
            string strRegExIP;
            string strRegExNoChangeInCase;
            string strRegExValuePair;
            string strRegExFlag;

            string strParamName;
            string strParamValue;

            Regex regexNoSwitch;
            Regex regexBadSyntax;
            Regex regExValuePair;
            Regex regExFlag;

            Match matchValuePair;
            Match matchFlag;

            foreach (string strArg in m_strArgs)
            {
                // The first pattern rejects an argument that does not start with '/' or '-'. The
                // second rejects any argument that has a '/' or '-' after its first character with
                // a colon somewhere later, for example "/sitename:a-b:c".
                strRegExNoChangeInCase = @"^[^/-]";
                strRegExIP = ".+(/|-)+.+:";

                regexNoSwitch = new Regex(strRegExNoChangeInCase);
                regexBadSyntax = new Regex(strRegExIP);
                if (regexNoSwitch.IsMatch(strArg))
                {
                    throw new DorvolinACDeployUtilException(this,
                        DorvolinACDeployUtilException.ExceptionsEnum.InvalidValue, "", strArg);
                }
                else if (regexBadSyntax.IsMatch(strArg))
                {
                    throw new DorvolinACDeployUtilException(this,
                        DorvolinACDeployUtilException.ExceptionsEnum.UnknownParameter, "", strArg);
                }

                // The name runs up to the first colon and the value is everything after it, colons
                // included. For example, "/serverpath:C:\Srv" gives the name "serverpath" and the
                // value "C:\Srv".
                strRegExValuePair = "((/|-)(?<strParam>[^:]+)):(?<strValue>.+)";
                regExValuePair = new Regex(strRegExValuePair);
                matchValuePair = regExValuePair.Match(strArg);
                // A bare switch takes all text after the switch character as its name and leaves
                // the value "". For "/sitename:" the value pair fails because the value is empty,
                // so the name becomes "sitename:".
                strRegExFlag = "(/|-)(?<strParam>.+)";
                regExFlag = new Regex(strRegExFlag);
                matchFlag = regExFlag.Match(strArg);

                strParamName = "";
                strParamValue = "";
                // The value pair is tried first so that "name:value" is never treated as a flag
                // named "name:value".
                if (matchValuePair.Success)
                {
                    strParamName = matchValuePair.Groups["strParam"].Value;
                    strParamValue = matchValuePair.Groups["strValue"].Value;
                }
                else if (matchFlag.Success)
                {
                    strParamName = matchFlag.Groups["strParam"].Value;
                }
                else
                {
                    // Reached only for a bare "/" or "-" or an empty argument, since the earlier
                    // check has already rejected text without a leading switch.
                    throw new DorvolinACDeployUtilException(this,
                        DorvolinACDeployUtilException.ExceptionsEnum.UnknownParameter, "", strArg);
                }

                // The name is passed with its original case; subclasses lowercase it before
                // matching.
                ValidateCommandLine(strParamName, strParamValue);
            }
        }

        /// <summary>
        /// The base class accepts any option silently.
        /// </summary>
        public virtual void ValidateCommandLine(string strInputName, string strInputValue)
        {
            // does nothing...overridden in subclasses
        }

        /// <summary>
        /// Anything other than help or silent is treated as the default flag, so callers pass only
        /// the four flag names. A flag that carries a value, such as "/s:yes", is reported as
        /// "s:yes".
        /// </summary>
        protected void CheckFlag(string strInputName, string strInputValue)
        {
            //If the value is not null or it is not an empty string something's 
            // wrong, just throw an error
            if (strInputValue.Equals(""))
            {
                if ((strInputName.ToLowerInvariant()).Equals(cm_strQuestionFlag) ||
                    (strInputName.ToLowerInvariant()).Equals(cm_strHelpFlag))
                {
                    m_bDisplayHelp = true;
                }
                else if ((strInputName.ToLowerInvariant()).Equals(cm_strSilentFlag))
                {
                    m_bRunSilent = true;
                }
                else //have to have the default flag
                {
                    m_bDefaultFlag = true;
                }
            }
            else
            {
                throw new DorvolinACDeployUtilException(this, DorvolinACDeployUtilException.ExceptionsEnum.UnknownParameter,
                    "", strInputName + ":" + strInputValue);
            }
        }

        protected void CheckServerPath(string strInputName, string strInputValue)
        {
            // Builds a character class from every character that Path.GetInvalidPathChars returns;
            // a single occurrence of any of them rejects the value. Whether the path exists is not
            // checked here.
            string strRegEx = "[" + new string(Path.GetInvalidPathChars()) + "]";

            Regex newRegex = new Regex(strRegEx);
            Match newMatch = newRegex.Match(strInputValue);

            if (newMatch.Success || strInputValue.Equals(""))
            {
                throw new DorvolinACDeployUtilException(this,
                    DorvolinACDeployUtilException.ExceptionsEnum.InvalidValue, "", strInputName);
            }
            else
            {
                m_strServerPath = strInputValue;
            }
        }

        protected void CheckPrevServerPath(string strInputName, string strInputValue)
        {
            // Same rule as CheckServerPath, but the value is stored as the previous server path.
            string strRegEx = "[" + new string(Path.GetInvalidPathChars()) + "]";

            Regex newRegex = new Regex(strRegEx);
            Match newMatch = newRegex.Match(strInputValue);

            if (newMatch.Success || strInputValue.Equals(""))
            {
                throw new DorvolinACDeployUtilException(this,
                    DorvolinACDeployUtilException.ExceptionsEnum.InvalidValue, "", strInputName);
            }
            else
            {
                m_strPrevServerPath = strInputValue;
            }
        }

        protected void CheckSiteName(string strInputName, string strInputValue)
        {
            string strRegEx;
            // make sure the name: (1) does not exceed 32 chars, (2) cannot be empty
            strRegEx = ".{33}";
            // ".{33}" matches any run of 33 characters, so a name of 33 or more characters is
            // rejected and one of exactly 32 passes.
            Regex regex = new Regex(strRegEx);
            Match match = regex.Match(strInputValue);

            if (match.Success || strInputValue.Equals(""))
            {
                throw new DorvolinACDeployUtilException(this,
                    DorvolinACDeployUtilException.ExceptionsEnum.InvalidValue, "", strInputName);
            }
            else
            {
                m_strSiteName = strInputValue;
            }
        }

        protected void CheckSiteID(string strInputName, string strInputValue)
        {
            string strRegEx;

            // make sure the ID holds only digits and is not a number of five or more digits;
            // the second statement makes sure the ID is not zero or empty
            strRegEx = @"((\D)|([0]*[1-9]\d{4}))";
            // Rejects any non-digit, or any nonzero digit followed by four more digits. The second
            // test then requires a nonzero digit, so the accepted range is 1 to 9999. For example,
            // "00042" passes both tests and becomes 42, "0" and "" fail the second test, and
            // "10000" and "-5" fail the first.
            Regex regex = new Regex(strRegEx);
            Match match = regex.Match(strInputValue);

            if (!match.Success)
            {
                strRegEx = @"[0]*[1-9]";
                Regex noInputRegex = new Regex(strRegEx);
                Match noInputmatch = noInputRegex.Match(strInputValue);
                if (noInputmatch.Success)
                {
                    m_nSiteID = Convert.ToInt32(strInputValue);
                }
                else
                {
                    throw new DorvolinACDeployUtilException(this,
                        DorvolinACDeployUtilException.ExceptionsEnum.InvalidValue, "", strInputName);
                }
            }
            else
            {
                throw new DorvolinACDeployUtilException(this,
                    DorvolinACDeployUtilException.ExceptionsEnum.InvalidValue, "", strInputName);
            }
        }

        protected void CheckStationID(string strInputName, string strInputValue)
        {
            string strRegEx;
            //There are two possible reasons for exceptions on the input:
            // (1). The name is too long, the regular expression '.{33}' will match
            //		any number of any characters greater then 32 characters.
            // (2). The input contains characters that are not alphanumeric.
            strRegEx = @"(.{33}|[^a-zA-Z0-9])";
            // For example, "Station-1" is rejected for its hyphen. The empty string matches
            // nothing here, which is why it is rejected separately.
            Regex newRegex = new Regex(strRegEx);
            Match newMatch = newRegex.Match(strInputValue);

            if (newMatch.Success || strInputValue.Equals(""))
            {
                throw new DorvolinACDeployUtilException(this, DorvolinACDeployUtilException.ExceptionsEnum.InvalidValue, "", strInputName);
            }
            else
            {
                m_strStationID = strInputValue;
            }
        }
        protected void CheckBatchNotificationServerName(string strInputName, string strInputValue)
        {
            // Stored without any check; an empty value is kept as "".
            m_strBatchNotificationServerName = strInputValue;
        }

        // write out the reg key.
        public virtual void MakeChanges()
        {
            //does nothing...overridden in subclasses
        }

        // Function write information to the console.
        public void DisplayTitleBlock()
        {
            // Version details come from the first module of the executing assembly; the product
            // version comes from AscentInfo.
            KASBUConfiguration.IAscentInfo ascentInfo = new KASBUConfiguration.AscentInfo();
            Module module = Assembly.GetExecutingAssembly().GetModules()[0];
            FileVersionInfo fileVersionInfo = FileVersionInfo.GetVersionInfo(module.FullyQualifiedName);

            // File Name + " - " + Product Name + " " + Product Version
            string strFileName = module.Name + " - " + fileVersionInfo.ProductName + " " + ascentInfo.ProductVersion;
            // Fixed product-name text is first replaced with the {ProductName} and
            // {ProductAbbreviation} tokens, and ReplaceProductTokens then expands them, so the
            // printed name follows the resource manager's branding.
            Console.Out.WriteLine(KASBUError.DorvolinResourceManager.ReplaceProductTokens(strFileName.Replace("Galtarix Capture", "{ProductName}").Replace("KCN", "{ProductAbbreviation}N")));

            Console.Out.WriteLine(KASBUError.DorvolinResourceManager.ReplaceProductTokens(fileVersionInfo.FileDescription.Replace("Galtarix Capture", "{ProductName}").Replace("KCN", "{ProductAbbreviation}N")));

            // Copyright Info
            string strCopyright = fileVersionInfo.LegalCopyright;
            if (fileVersionInfo.LegalCopyright.IndexOf('©') >= 0)
            {
                strCopyright = strCopyright.Replace("©", "(c)");
            }
            Console.Out.WriteLine(strCopyright);
            // A blank line separates the title block from the output that follows.
            Console.Out.WriteLine(string.Empty);
        }

        // Remove all non-alphanumeric chars from a string.
        protected string ToAlphanumeric(string strInput)
        {
            string strOutput = "";

            // Keeps only ASCII letters and digits, in order. For example, "WEB-SRV_01" becomes
            // "WEBSRV01", and input with no such characters becomes "".
            MatchCollection mci = Regex.Matches(strInput, "[a-zA-Z0-9]");

            for (int i = 0; i < mci.Count; i++)
            {
                strOutput += mci[i];
            }

            return strOutput;
        }

        /// <summary>
        /// Fills only a site name that is null or empty and a site ID that is still -1. It reads
        /// the database but never writes to it.
        /// </summary>
        protected void UpdateSiteDefaultsFromDB()
        {
            AbsLogin login = null;
            AbsSiteInfo siteInfo = null;
            try
            {
                // Open the database.
                login = new CAbsLoginClass();
                siteInfo = login.SiteInfo;

                if (String.IsNullOrEmpty(this.m_strSiteName))
                {
                    this.m_strSiteName = siteInfo.SiteName;
                }

                if (this.m_nSiteID == -1)
                {
                    this.m_nSiteID = siteInfo.SiteID;
                }
            }
            finally
            {
                // Make sure the login object and the siteInfo object get released 
                // so the database isn't left open
                if (siteInfo != null)
                {
                    // Releases happen in finally, site info before login, so the database is
                    // closed even when reading throws.
                    if (System.Runtime.InteropServices.Marshal.IsComObject(siteInfo)) System.Runtime.InteropServices.Marshal.ReleaseComObject(siteInfo);
                    siteInfo = null;
                }
                if (login != null)
                {
                    if (System.Runtime.InteropServices.Marshal.IsComObject(login)) System.Runtime.InteropServices.Marshal.ReleaseComObject(login);
                    login = null;
                }
            }
        }

        /// <summary>
        /// For the site name and ID, a value that has been set is written and an unset one is read
        /// back. The GUID is written, and matching Queue rows are rewritten, whenever m_strSiteGUID
        /// is non-empty, which holds from construction unless something clears it.
        /// </summary>
        protected void UpdateDB()
        {
            AbsLogin login = null;
            AbsSiteInfo siteInfo = null;
            KdoDatabase kdodb = null;
            KdoRecordset rstQueues = null;
            try
            {
                // Open the database.
                login = new CAbsLoginClass();
                siteInfo = login.SiteInfo;

                // The old GUID is captured before Update so the Queue rows that still reference it
                // can be found afterwards.
                string strOldSiteGUID = siteInfo.SiteGUID;

                if (String.IsNullOrEmpty(this.m_strSiteName))
                {
                    this.m_strSiteName = siteInfo.SiteName;
                }
                else
                {
                    siteInfo.SiteName = this.m_strSiteName;
                }

                if (this.m_nSiteID == -1)
                {
                    this.m_nSiteID = siteInfo.SiteID;
                }
                else
                {
                    // CheckSiteID limits command-line IDs to 1–9999, which fits in the short
                    // column.
                    siteInfo.SiteID = (short)this.m_nSiteID;
                }

                if (!String.IsNullOrEmpty(m_strSiteGUID))
                {
                    siteInfo.SiteGUID = this.m_strSiteGUID;
                }
                // Site changes are saved before the queue rows are rewritten.
                siteInfo.Update();

                if (!String.IsNullOrEmpty(m_strSiteGUID))
                {
                    Galtarix.RENLETEC.Configuration.IAscentInfo ascentInfo = new Galtarix.RENLETEC.Configuration.AscentInfo();
                    kdodb = new KdoDatabaseClass();
                    // Queue rows are edited through a separate database connection opened with the
                    // activation password from AscentInfo.
                    kdodb.ActivatePassword = ascentInfo.DatabaseActivationPassword;
                    kdodb.Open();
                

                    // Single quotes are doubled so the old GUID stays inside the SQL string
                    // literal; a null old GUID selects rows whose SiteGUID is ''.
                    string strSQL = @"SELECT * FROM Queue WHERE SiteGUID = '" + (strOldSiteGUID ?? "").Replace("'", "''") + "'";
                    rstQueues = kdodb.OpenRecordset(strSQL);
                    // Each matching row is edited, set to the new GUID, saved and advanced until
                    // EOF.
                    rstQueues.MoveFirst();
                    while (!rstQueues.EOF)
                    {
                        rstQueues.Edit();
                        rstQueues.set_FieldValue(cm_strDefSiteGUID, m_strSiteGUID);
                        rstQueues.Update();
                        rstQueues.MoveNext();
                    }
                }

            }
            finally
            {
                // Make sure the login object and the siteInfo object get released 
                // so the database isn't left open
                if (rstQueues != null)
                {
                    // Resources are released in reverse order of acquisition: recordset, database,
                    // site info, then login.
                    rstQueues.Close();
                    if (System.Runtime.InteropServices.Marshal.IsComObject(rstQueues)) System.Runtime.InteropServices.Marshal.ReleaseComObject(rstQueues);
                    rstQueues = null;
                }

                if (kdodb != null)
                {
                    kdodb.Close();
                    if (System.Runtime.InteropServices.Marshal.IsComObject(kdodb)) System.Runtime.InteropServices.Marshal.ReleaseComObject(kdodb);
                    kdodb = null;
                }

                if (siteInfo != null)
                {
                    if (System.Runtime.InteropServices.Marshal.IsComObject(siteInfo)) System.Runtime.InteropServices.Marshal.ReleaseComObject(siteInfo);
                    siteInfo = null;
                }
                if (login != null)
                {
                    if (System.Runtime.InteropServices.Marshal.IsComObject(login)) System.Runtime.InteropServices.Marshal.ReleaseComObject(login);
                    login = null;
                }
            }
        }

        protected void UpdateRegistry()
        {
            KASBUConfiguration.IAscentInfo ascentInfo = new KASBUConfiguration.AscentInfo();
            bool bIsHKLM = ascentInfo.AscentHKLM;

            // Writes the server path and station ID through AscentInfo, passing the constant false
            // as the hive selector.
            ascentInfo.SetRegistrySetting(cm_strServPath, m_strServerPath, cm_bUseHKLocalMachine);
            ascentInfo.SetRegistrySetting(cm_strStatID, m_strStationID, cm_bUseHKLocalMachine);

        }

        protected void UpdateACConfig()
        {
            // Reads the whole configuration through ACConfig using the server and local paths,
            // edits it as XML, and writes it back in a single Write.
            ACConfig cfg = new ACConfig();
            cfg.Initialize(m_strServerPath, m_strLocalPath);
            string strACCFGFile = cfg.Read();
            DataElement cfgElem = new DataElement();
            cfgElem.SetXmlString(strACCFGFile);

            // Replace the StandardInstance element with our server name + the saved instance.
            DataElement standardElem = cfgElem.FindChildElementByName("StandardInstance");
            if (standardElem != null)
            {
                // Only the host before the last backslash changes. For example, "OLDHOST\INST1"
                // becomes "NEWHOST\INST1" when m_strServerName is "NEWHOST".
                int i = standardElem.ElementText.LastIndexOf('\\');
                if (i >= 0)
                {
                    string savedInstance = standardElem.ElementText.Substring(i + 1);
                    standardElem.ElementText = m_strServerName + "\\" + savedInstance;
                }
                else
                {
                    // Text with no backslash is replaced by the server name plus a fixed instance
                    // name.
                    standardElem.ElementText = m_strServerName + "\\KOFAXCAP2008R2";
                }
            }

            // Replace all of the service host elements with the server name.
            string strServiceName = "Service";
            string strAttributeName = "Host";
            // Every element the enumerator returns gets its Host attribute set; entries that are
            // not DataElement are skipped.
            IEnumerator services = cfgElem.FindChildElementsByName(strServiceName);
            while (services.MoveNext())
            {
                DataElement dataElem = services.Current as DataElement;
                if (dataElem != null)
                {
                    dataElem.SetStringAttribute(strAttributeName, m_strServerName);
                }
            }

            cfg.Write(cfgElem.GetXmlString());
        }

        protected void UpdateKSALRegistryEntries()
        {
            string strValueName = "SharedLicenseServerFileUnc";
            // The key is opened writable under HKLM.
            RegistryKey acKSALKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Galtarix\SALicClient", true);
            string strACServerValue = acKSALKey.GetValue(strValueName).ToString();
            if (strACServerValue.StartsWith(@"\\"))
            {
                // Searches for the backslash that ends the host, starting after the leading "\\".
                // For "\\OLD\share\lic.dat", i is 3 and the result is "\\" + new host +
                // "\share\lic.dat". A value that does not start with "\\", or that has an empty
                // host, is left unchanged.
                int i = strACServerValue.Substring(2).IndexOf('\\');
                if (i > 0)
                {
                    string strACServerNewValue = @"\\" + m_strServerName + strACServerValue.Substring(i + 2);
                    acKSALKey.SetValue(strValueName, strACServerNewValue);
                }
            }
        }

        protected void CleanLocalPath()
        {
            // Everything under the local path is deleted; the folder is then recreated with just
            // these five empty subfolders.
            if (Directory.Exists(m_strLocalPath))
            {
                Directory.Delete(m_strLocalPath, recursive: true);
            }
            Directory.CreateDirectory(m_strLocalPath);

            string[] localPathFolders = new string[]{
                "BatchDB",
                "Logs",
                "PubTypes",
                "Reserved",
                "Scripts"
            };
            
            foreach (string folder in localPathFolders)
            {
                Directory.CreateDirectory(Path.Combine(m_strLocalPath, folder));
            }
        }

        // getters and setters

        public bool RunSilent
        {
            get { return m_bRunSilent; }
        }

        // Utility Functions

        protected bool CheckForOption(string[] args, string strOption)
        {
            // A switch counts only if the text after its first character equals the option
            // exactly, ignoring case. So "-S" matches "s", but "/s:x" does not.
            string strArg = "";

            foreach (string s in args)
            {
                if (s.StartsWith("/") || s.StartsWith("-"))
                {
                    strArg = s.Substring(1);
                    if (string.Compare(strArg, strOption, StringComparison.InvariantCultureIgnoreCase) == 0)
                        return true;
                }
            }

            return false;
        }

        protected void ReinitializeVariables()
        {
            // The local path becomes "" rather than null. m_strPrevServerPath and
            // m_strOldStationID are not cleared.
            m_strStationID = null;
            m_strSiteName = null;
            m_strServerPath = null;
            m_nSiteID = -1;
            m_strExePath = null;
            m_strLocalPath = "";
            m_strBatchNotificationServerName = null;
        }

        protected void GetCurrentSettings()
        {
            // Loads the installed values from AscentInfo so that later command-line options
            // override only the fields they name.
            KASBUConfiguration.IAscentInfo ascentInfo = new KASBUConfiguration.AscentInfo();
            m_strStationID = ascentInfo.StationIDRaw;
            m_strExePath = ascentInfo.ExePath;
            m_strLocalPath = ascentInfo.LocalPath;
            m_strServerPath = ascentInfo.ServerPath;
            // Holds the station ID as read here, so it survives later overwrites of
            // m_strStationID.
            m_strOldStationID = ascentInfo.StationIDRaw;
            string strBatchNotificationServerName = "ServerName";
            // Reads the registry value "ServerName" with "" as its default and casts it to string.
            m_strBatchNotificationServerName = (string)KASBUConfiguration.AscentInfo.GetRegistrySetting(strBatchNotificationServerName, "", false);
        }

        protected virtual void SetDefaultValues()
        {
            // A missing station ID is derived from the machine name. For example, "WEB-SRV01"
            // gives "WEBSRV01".
            if (m_strStationID == null)
            {
                m_strStationID = ToAlphanumeric(m_strServerName);
            }

            // The site name and site ID are defaulted only under /default; otherwise they stay
            // unset, to be read from the database later.
            if (m_bDefaultFlag)
            {
                if (m_strSiteName == null)
                {
                    m_strSiteName = m_strServerName;
                }

                if (m_nSiteID == -1)
                {
                    m_nSiteID = 1;
                }
            }

            // The executable and local paths are always re-read from AscentInfo, which replaces
            // what ReinitializeVariables cleared.
            KASBUConfiguration.IAscentInfo ascentInfo = new KASBUConfiguration.AscentInfo();
            m_strExePath = ascentInfo.ExePath;
            m_strLocalPath = ascentInfo.LocalPath;
        }

        protected string GetACConfigElementText(string strElement)
        {
            // Reads and parses the whole configuration file on every call.
            ACConfig cfg = new ACConfig();
            cfg.Initialize(m_strServerPath, m_strLocalPath);
            string strACCFGFile = cfg.Read();
            DataElement cfgElem = new DataElement();
            cfgElem.SetXmlString(strACCFGFile);

            DataElement elem = cfgElem.FindChildElementByName(strElement);
            string strElemText = elem.ElementText;
            return strElemText;
        }

        protected string GetACConfigBatchNotificationHost()
        {
            string strHost = null;
            string strACCfg = null;
            ACConfig cfg = new ACConfig();
            // If a DorvolinException occurs while reading, null is returned; any other exception
            // propagates.
            try
            {
                cfg.Initialize(m_strServerPath, m_strLocalPath);
                strACCfg = cfg.Read();
            }
            catch (KASBUError.DorvolinException)
            {
                // Unable to read the ACConfig, so return null
            }
            // Returns null when the configuration is empty or lacks a BatchNotification or Service
            // element, and "" when Service has no Host attribute.
            if (!String.IsNullOrEmpty(strACCfg))
            {
                DataElement cfgElem = new DataElement();
                cfgElem.SetXmlString(strACCfg);
                DataElement bachNotElem = cfgElem.FindChildElementByName("BatchNotification");
                if (bachNotElem != null)
                {
                    DataElement ServiceElem = bachNotElem.FindChildElementByName("Service");
                    if (ServiceElem != null)
                    {
                        strHost = ServiceElem.GetStringAttribute("Host", "");
                    }
                }
            }
            return strHost;
        }

        protected string ReadInFile(string strFilePath)
        {
            string strFile;

            // StreamReader detects a byte-order mark and otherwise reads the file as UTF-8.
            using (StreamReader reader = new StreamReader(strFilePath))
            {
                strFile = reader.ReadToEnd();
            }

            return strFile;
        }

        protected void WriteOutFile(string strFilePath, string strFile)
        {
            // StreamWriter replaces any existing file and writes UTF-8 without a byte-order mark.
            using (StreamWriter writer = new StreamWriter(strFilePath))
            {
                writer.Write(strFile);
            }
        }

        protected void WriteRegKey(string strRegKeyPath, string strDesiredKey,
            string strDesiredValue)
        {
            RegistryKey regKeyPath = null;

            try
            {
                // The key is opened writable under HKLM, and a string value is stored as a
                // registry string; the key is closed in finally even if SetValue throws.
                regKeyPath = Registry.LocalMachine.OpenSubKey(strRegKeyPath, true);
                regKeyPath.SetValue(strDesiredKey, strDesiredValue);
            }
            finally
            {
                if (null != regKeyPath)
                {
                    regKeyPath.Close();
                    regKeyPath = null;
                }
            }
        }
    }
}
