/*
 * Views, adds or removes site-switch URLs stored as URL children of an ACIServer/SiteSwitch
 * element in the configuration XML. Main picks the action from the first argument, and its
 * StatusEnum result becomes the process exit code. Adding and removing go through DoEdit, which
 * requires a URL and validated user credentials, and adding also requires a passing license check.
 * Each operation reads the whole configuration through ACConfig into a DataElement tree, and the
 * edit paths write the whole tree back afterwards.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Text.RegularExpressions;
using Galtarix.ACConfiguration;
using Galtarix.ACIS.KcnsCmdLineUtil;
using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Log;
using Galtarix.RENLETEC.Xml;

namespace KcnsSiteSwitch
{
    /// <summary>
    /// Values are implicit and follow declaration order (Normal 0, BadUsage 1 up to UnknownError
    /// 6), and Main returns them as exit codes, so reordering or inserting members changes the
    /// codes callers see.
    /// </summary>
    enum StatusEnum
    {
        Normal = 0,
        BadUsage,
        LoginRequired,
        LoginFailed,
        SiteNotFound,
        LicenseError,
        UnknownError
    }

    public class KcnsSiteSwitchApp
    {
        private const string cm_strACIServerElementName = "ACIServer";
        private const string cm_strSiteSwitchElementName = "SiteSwitch";
        private const string cm_strSiteSwitchURLElementName = "URL";
        /// <summary>
        /// Switch patterns accept either a slash or a dash prefix and are matched
        /// case-insensitively in Main. The URL and remove patterns are also passed to DoEdit as
        /// command tags and compared there by exact string equality.
        /// </summary>
        private const string cm_strRegXURL = "^[/-]url$";
        private const string cm_strRegXView = "^[/-]v$";
        private const string cm_strRegXRemove = "^[/-]r$";
        /// <summary>
        /// Matches "/?", "-?", "/h" and "-h", case-insensitively.
        /// </summary>
        private const string cm_strRegXHelp = "^[/-][\\?h]$";

        /// <summary>
        /// Implementation of KcnsSiteSwitch.Main.
        /// </summary>
        /// <returns>int</returns>
        [STAThread]
        public static int Main( string[] args )
        {
            StatusEnum retValue = StatusEnum.Normal;

            try
            {
                Utility.DisplayCopyrightInfo(System.Reflection.Assembly.GetExecutingAssembly().GetModules()[0]);

                // With no arguments or the view switch, the current list is printed, and the
                // result stays Normal.
                if( args.Length == 0 || Regex.IsMatch( args[0], cm_strRegXView, RegexOptions.IgnoreCase ) )
                {
                    ShowSwitchPrimarySites();
                }
                else if( Regex.IsMatch( args[0], cm_strRegXURL, RegexOptions.IgnoreCase ) )
                {
                    retValue = DoEdit( args, cm_strRegXURL );
                }
                else if( Regex.IsMatch( args[0], cm_strRegXRemove, RegexOptions.IgnoreCase ) )
                {
                    retValue = DoEdit( args, cm_strRegXRemove );
                }
                else
                {
                    // Usage is shown for any unrecognized first argument, but only a help switch
                    // keeps the exit status Normal.
                    DisplayUsage();

                    // Bad command-line argument. But user may
                    // just want to the display the usage info.
                    if( !Regex.IsMatch( args[0], cm_strRegXHelp, RegexOptions.IgnoreCase ) )
                        retValue = StatusEnum.BadUsage;
                }
            }
            catch( Exception e )
            {
                // Any exception thrown by configuration, license or credential calls ends up here
                // and is reported as UnknownError instead of escaping Main.
                Console.WriteLine( KcnsSiteSwitchRes.IDS_ERROR_MSG );
                Console.WriteLine( e.Message );

                retValue = StatusEnum.UnknownError;
            }

            return( (int)retValue );
        }

        /// <summary>
        /// Takes the URL from args[1], the username from args[2] and the password from args[3]. A
        /// missing URL is rejected before credentials are checked. For the add command,
        /// ValidateUser must succeed and the license check must pass. For remove, only ValidateUser
        /// must succeed. If validation fails, an empty username yields LoginRequired and any other
        /// username yields LoginFailed.
        /// </summary>
        private static StatusEnum DoEdit( string[] args, string editCommand )
        {
            StatusEnum  retValue = StatusEnum.Normal;

            String URL = "";
            String strUsername = "";
            String strPassword = "";

            ParseSetSwitchArgs( args , ref URL, ref strUsername, ref strPassword );

            if( URL.Length == 0 )
            {
                DisplayUsage();

                retValue = StatusEnum.BadUsage;
            }
            else if( Utility.ValidateUser( strUsername, strPassword ) )
            {
                if( editCommand.Equals( cm_strRegXURL ) )
                {
                    if ( HasEnterpriseLicense() )
                    {
                        SetSwitchPrimary( URL );
                    }
                    else
                    {
                        DisplayLicenseError();

                        // Returns early so a license failure reports LicenseError instead of the
                        // Normal status held in retValue.
                        return( StatusEnum.LicenseError );
                    }
                }
                else if( editCommand.Equals( cm_strRegXRemove ) )
                    RemoveSwitchPrimary( URL );
            }
            else
            {
                if( strUsername.Length == 0 )
                {
                    Console.WriteLine( String.Format( KcnsSiteSwitchRes.IDS_LOGIN_REQUIRED ) );

                    retValue = StatusEnum.LoginRequired;
                }
                else
                {
                    Console.WriteLine(
                        String.Format( KcnsSiteSwitchRes.IDS_LOGIN_FAILED ) );

                    retValue = StatusEnum.LoginFailed;
                }
            }

            return( retValue );
        }

        /// <summary>
        /// Returns true only when CheckFeatureLicense for feature 15 returns without a
        /// LicClientException. The remaining grace days value it fills in is not used, and any
        /// other exception type propagates to Main.
        /// </summary>
        private static bool HasEnterpriseLicense()
        {
            using ( LicClientConnection licenseConnection = new LicClientConnection() )
            {
                licenseConnection.Init( "KcnsSiteSwitch DR License Check" );

                int remainingGraceDays = 0;
                try
                {
                    licenseConnection.CheckFeatureLicense( 15, ref remainingGraceDays );
                }
                catch ( LicClientException )
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Prints the license message and also records it through CaptureLog, with the numeric
        /// fields passed as zero and the trailing strings empty.
        /// </summary>
        private static void DisplayLicenseError()
        {
            Console.WriteLine( KcnsSiteSwitchRes.EnterpriseLicenseRequired );

            CaptureLog captureLog = new CaptureLog();
            captureLog.SetAppInfo( "KcnsSiteSwitch", "" );
            captureLog.LogError(
                "DisplayLicenseError",
                0,
                0,
                0,
                0,
                0,
                KcnsSiteSwitchRes.EnterpriseLicenseRequired,
                "",
                "" );
        }

        private static void ParseSetSwitchArgs( String[] arguments, ref String strURL, ref String strUsername, ref String strPassword )
        {
            if( arguments.Length >= 2 )
                strURL = arguments[ 1 ];

            if( arguments.Length >= 3 )
                strUsername = arguments[ 2 ];

            if( arguments.Length >= 4 )
                strPassword = arguments[ 3 ];
        }

        /// <summary>
        /// Prints the text of each URL element under ACIServer/SiteSwitch, one per line. If either
        /// parent element is absent or there are no URL children, nSiteCount stays 0 and the
        /// empty-list message is printed instead.
        /// </summary>
        private static void ShowSwitchPrimarySites()
        {
            DataElement    oACIServer = new DataElement();
            IACConfig   oConfig = new ACConfig();

            oConfig.Initialize( AscentInfo.ServerPath, AscentInfo.LocalPath );
            oACIServer.SetXmlString( oConfig.Read() );

            DataElement    oACIServerElement = oACIServer.FindChildElementByName( cm_strACIServerElementName );
            int         nSiteCount = 0;

            // A null reference and an element reporting IsNull are both treated as absent, here
            // and in the other configuration methods.
            if( oACIServerElement != null && !oACIServerElement.IsNull() )
            {
                DataElement oSiteSwitchElement = oACIServerElement.FindChildElementByName( cm_strSiteSwitchElementName );

                if( oSiteSwitchElement != null && !oSiteSwitchElement.IsNull() )
                {
                    IEnumerator    oURLEnum = oSiteSwitchElement.FindChildElementsByName( cm_strSiteSwitchURLElementName );

                    while( oURLEnum.MoveNext() )
                    {
                        DataElement oURLElement = (DataElement)oURLEnum.Current;

                        Console.WriteLine( oURLElement.ElementText );

                        ++nSiteCount;
                    }
                }
            }

            if( nSiteCount == 0 )
            {
                Console.WriteLine( String.Format( KcnsSiteSwitchRes.IDS_EMPTY_SITE_LIST ) );
            }
        }

        /// <summary>
        /// Creates the ACIServer and SiteSwitch elements when they are absent, so the first add
        /// works on an empty configuration.
        /// </summary>
        private static void SetSwitchPrimary( String strURL )
        {
            DataElement    oACIServer = new DataElement();
            IACConfig      oConfig = new ACConfig();

            oConfig.Initialize( AscentInfo.ServerPath, AscentInfo.LocalPath );
            oACIServer.SetXmlString( oConfig.Read() );

            DataElement    oACIServerElement = oACIServer.FindChildElementByName( cm_strACIServerElementName );

            if( oACIServerElement == null || oACIServerElement.IsNull() )
                oACIServerElement = oACIServer.CreateChildElement( cm_strACIServerElementName );

            DataElement    oSiteSwitchElement = oACIServerElement.FindChildElementByName( cm_strSiteSwitchElementName );

            if( oSiteSwitchElement == null || oSiteSwitchElement.IsNull() )
                oSiteSwitchElement = oACIServerElement.CreateChildElement( cm_strSiteSwitchElementName );

            if( !SiteSwitchURLExists( oSiteSwitchElement, strURL ) )
            {
                DataElement    oURLElement = oSiteSwitchElement.CreateChildElement( cm_strSiteSwitchURLElementName );

                oURLElement.ElementText = strURL;
            }

            // The configuration is written back even when the URL was already present and the tree
            // is unchanged.
            oConfig.Write( oACIServer.GetXmlString() );
        }

        /// <summary>
        /// Deletes at most one URL that matches case-insensitively. Nothing is reported when no URL
        /// matches.
        /// </summary>
        private static void RemoveSwitchPrimary( String strURL )
        {
            DataElement    oACIServer = new DataElement();
            IACConfig      oConfig = new ACConfig();

            oConfig.Initialize( AscentInfo.ServerPath, AscentInfo.LocalPath );
            oACIServer.SetXmlString( oConfig.Read() );

            DataElement    oACIServerElement = oACIServer.FindChildElementByName( cm_strACIServerElementName );

            if( oACIServerElement != null && !oACIServerElement.IsNull() )
            {
                DataElement oSiteSwitchElement = oACIServerElement.FindChildElementByName( cm_strSiteSwitchElementName );

                if( oSiteSwitchElement != null && !oSiteSwitchElement.IsNull() )
                {
                    IEnumerator    oURLEnum = oSiteSwitchElement.FindChildElementsByName( cm_strSiteSwitchURLElementName );

                    while( oURLEnum.MoveNext() )
                    {
                        DataElement oURLElement = (DataElement)oURLEnum.Current;

                        if( oURLElement.ElementText.Equals( strURL, StringComparison.CurrentCultureIgnoreCase ) )
                        {
                            oSiteSwitchElement.DeleteChild( oURLElement );

                            // Stops enumerating right after the delete, so only the first match is
                            // removed and the enumerator is not advanced over the modified child
                            // list.
                            break;
                        }
                    }

                    // Runs whenever the SiteSwitch element exists, even if nothing matched. If the
                    // element is missing, nothing is written.
                    oConfig.Write( oACIServer.GetXmlString() );
                }
            }
        }

        /// <summary>
        /// Compares with the current culture, ignoring case, which is the same rule
        /// RemoveSwitchPrimary uses when matching.
        /// </summary>
        private static bool SiteSwitchURLExists( DataElement oSiteSwitchElement, String strURL )
        {
            IEnumerator oURLEnum = oSiteSwitchElement.FindChildElementsByName( cm_strSiteSwitchURLElementName );

            while( oURLEnum.MoveNext() )
            {
                DataElement oURLElement = (DataElement)oURLEnum.Current;

                if( oURLElement.ElementText.Equals( strURL, StringComparison.CurrentCultureIgnoreCase ) )
                    return true;
            }

            return false;
        }

        private static void DisplayUsage()
        {
            // The format arguments supply line breaks (and tabs for the parameter list) to the
            // placeholders in the resource strings.
            Console.WriteLine( System.String.Format(
                KcnsSiteSwitchRes.IDS_USAGE_EXAMPLE,
                "\n\n" ) );
            Console.WriteLine();
            // The parameter text is passed through ReplaceProductTokens after formatting, while
            // the example and warning strings are printed without that step.
            Console.WriteLine(
                DorvolinResourceManager.ReplaceProductTokens(
                    String.Format(
                    KcnsSiteSwitchRes.IDS_USAGE_PARAMETERS,
                    "\n\n\t",
                    "\t" ) ) );
            Console.WriteLine();
            Console.WriteLine(
                String.Format(
                KcnsSiteSwitchRes.IDS_USAGE_URL_WARN ) );
        }
    }
}
