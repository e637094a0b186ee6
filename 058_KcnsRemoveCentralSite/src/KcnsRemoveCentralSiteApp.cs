/*
 * Command-line tool that either lists or removes the alternate sites configured in an
 * AcisProfileManager, choosing the action from the first argument. Main reads that option: with no
 * arguments or the view option it prints every stored URL, and with the remove option it takes a
 * URL plus an optional username and password from the following arguments. Remove runs only after
 * Utility.ValidateUser accepts the credentials. It then normalizes the URL, finds the first stored
 * site that matches it and deletes that site by its GUID. The outcome becomes the process exit
 * code through StatusEnum.
 */
using System;
using System.Collections;
using System.Text.RegularExpressions;
using System.Reflection;
using Galtarix.ACIS.KcnsCmdLineUtil;
using Galtarix.ACIS.ACISConfiguration;

namespace KcnsRemoveCentralSite
{
    /// <summary>
    /// Main casts the chosen member to int and returns it, so these numbers are the process exit
    /// codes.
    /// </summary>
    enum StatusEnum
    {
        Normal = 0,
        BadUsage = 1,
        LoginRequired = 2,
        LoginFailed = 3,
        SiteNotFound = 4,
        UnknownError = 5, 
    };

    public class KcnsRemoveCentralSiteApp
    {
        /// <summary>
        /// Each option is a single letter after either '/' or '-', matched case-insensitively, so
        /// "-R" and "/r" both select remove.
        /// </summary>
        const string cm_strRegXRemove = "^[/-]r$";
        const string cm_strRegXView = "^[/-]v$";
        const string cm_strRegXHelp = "^[/-][\\?h]$";

        /// <summary>
        /// IsSiteURLMatch uses these pieces to complete a partial URL before comparing it.
        /// </summary>
        const string cm_strHTTPProtocol = "http://";
        const string cm_strHTTPSProtocol = "https://";
        const string cm_strACISPath = "/acis";

        [STAThread]
        public static int Main(string[] args)
        {
            // Stays Normal on the view and help paths, so "/?" exits with 0.
            StatusEnum status = StatusEnum.Normal;

            try
            {
                Utility.DisplayCopyrightInfo(Assembly.GetExecutingAssembly().GetModules()[0]);

                // The length test runs first, so an empty argument list never indexes args[0] and
                // defaults to viewing.
                if (args.Length == 0 || Regex.IsMatch(args[0], cm_strRegXView, RegexOptions.IgnoreCase))
                {
                    ViewAlternateSiteURLs();
                }
                else if (Regex.IsMatch(args[0], cm_strRegXRemove, RegexOptions.IgnoreCase))
                {
                    string strUsername = "";
                    string strPassword = "";
                    string strHttpUrl = "";

                    // Arguments that are not supplied leave these strings empty.
                    ParseRemoveSiteArgs(args, ref strHttpUrl, ref strUsername, ref strPassword);

                    // An empty URL is reported as bad usage before any credentials are checked.
                    if (strHttpUrl.Length == 0)
                    {
                        DisplayUsage();
                        status = StatusEnum.BadUsage;
                    }
                    else if (Utility.ValidateUser(strUsername, strPassword))
                    {
                        status = RemoveAlternateSite(strHttpUrl);
                    }
                    else
                    {
                        // Validation failed; an empty username gives LoginRequired, and a rejected
                        // non-empty one gives LoginFailed.
                        if (strUsername.Length == 0)
                        {
                            Console.WriteLine(String.Format(KcnsRemoveCentralSiteRes.IDS_LOGIN_REQUIRED));
                            status = StatusEnum.LoginRequired;
                        }
                        else
                        {
                            Console.WriteLine(String.Format(KcnsRemoveCentralSiteRes.IDS_LOGIN_FAILED));
                            status = StatusEnum.LoginFailed;
                        }
                    }
                }
                else
                {
                    DisplayUsage();
                    // Help prints the usage and still exits Normal, while any other unknown option
                    // prints the usage and returns BadUsage.
                    if (!Regex.IsMatch(args[0], cm_strRegXHelp, RegexOptions.IgnoreCase))
                    {
                        status = StatusEnum.BadUsage;
                    }
                }
            }
            catch (Exception e)
            {
                // Any exception from the profile manager or the parsing code ends in exit code 5
                // after the message is printed.
                Console.WriteLine(KcnsRemoveCentralSiteRes.IDS_ERROR_MSG);
                Console.WriteLine(e.Message);
                status = StatusEnum.UnknownError;
            }

            return (int)status;
        }

        private static void ViewAlternateSiteURLs()
        {
            IAcisProfileManager manager = new AcisProfileManager();
            manager.InitAdminExtensions();

            ICollection alternateSites = manager.GetAlternateSites();

            if (alternateSites.Count == 0)
            {
                Console.WriteLine(String.Format(KcnsRemoveCentralSiteRes.IDS_EMPTY_SITE_LIST));
                return;
            }

            // Entries with an empty URL are skipped, so a list holding only such entries prints
            // nothing at all, not even the empty-list message.
            foreach (ICentralSiteInfo siteInfo in alternateSites)
            {
                if (siteInfo.SiteURL.Length == 0)
                    continue;

                Console.WriteLine(siteInfo.SiteURL);
            }
        }

        /// <summary>
        /// Remove alternate site using website URL
        /// </summary>
        /// <param name="strURL">Alternate site URL to match</param>
        /// <returns>Status code</returns>
        private static StatusEnum RemoveAlternateSite(string strURL)
        {
            IAcisProfileManager manager = new AcisProfileManager();
            manager.InitAdminExtensions();

            ICollection alternateSites = manager.GetAlternateSites();

            // Returning on the first match means only one entry is removed, even if several stored
            // URLs match.
            foreach (ICentralSiteInfo siteInfo in alternateSites)
            {
                if (IsSiteURLMatch(strURL, siteInfo.SiteURL))
                {
                    manager.RemoveAlternateSite(siteInfo.SiteGuid);
                    return StatusEnum.Normal;
                }
            }

            // Reached when the list is empty or no URL matches, and gives exit code 4.
            return StatusEnum.SiteNotFound;
        }

        /// <summary>
        /// Determine URL match, case-insensitive.
        /// If input doesn't contain Protool prefix, HTTP or HTTPS, do partial match.
        /// </summary>
        /// <param name="strInput">Input URL, must be valid site address</param>
        /// <param name="strExisting">Existing URL of a configured alternate site</param>
        /// <returns>true if matches website URL</returns>
        private static bool IsSiteURLMatch(string strInput, string strExisting)
        {
            // Every comparison below is culture-aware and ignores case.
            StringComparison stringComp = StringComparison.CurrentCultureIgnoreCase;

            // Only one trailing slash is removed, so "host//" becomes "host/" and then
            // "host//acis".
            if (strInput.EndsWith("/"))
            {
                // Remove trailing '/'
                strInput = strInput.Substring(0, strInput.Length - 1);
            }

            // For example, "server" becomes "server/acis", while "server/ACIS" is left as it is.
            if (!strInput.EndsWith(cm_strACISPath, stringComp))
            {
                // Append ACIS path
                strInput += cm_strACISPath;
            }

            if (!strInput.StartsWith(cm_strHTTPProtocol, stringComp) &&
                !strInput.StartsWith(cm_strHTTPSProtocol, stringComp))
            {
                string strURL = cm_strHTTPProtocol + strInput; 
                if (strURL.Equals(strExisting, stringComp))
                {
                    return true;
                }

                strURL = cm_strHTTPSProtocol + strInput;
                if (strURL.Equals(strExisting, stringComp))
                {
                    return true;
                }
            }

            // This is the only test for input that already has a scheme; input without a scheme
            // reaches it only if both prefixed forms failed.
            return strInput.Equals(strExisting, stringComp);
        }

        /// <summary>
        /// Parse arguments for removing alternate site
        /// </summary>
        /// <param name="arguments">Command line arguments</param>
        /// <param name="strURL">URL to be removed</param>
        /// <param name="strUsername">Administrator username if required</param>
        /// <param name="strPassword">Administrator password if required</param>
        private static void ParseRemoveSiteArgs(string[] arguments, ref string strURL, ref string strUsername, ref string strPassword)
        {
            // Arguments are read by position, so any beyond the fourth are ignored and missing
            // ones leave the caller's values unchanged.
            if (arguments.Length >= 2)
                strURL = arguments[1];
            if (arguments.Length >= 3)
                strUsername = arguments[2];
            if (arguments.Length >= 4)
                strPassword = arguments[3];
        }


        /// <summary>
        /// Displays ACIS Remove Central Site utility usage
        /// </summary>
        private static void DisplayUsage()
        {
            // The format arguments supply the line breaks and tabs that the resource strings
            // expect.
            Console.WriteLine(String.Format(KcnsRemoveCentralSiteRes.IDS_USAGE_EXAMPLE, "\n\n"));
            Console.WriteLine();
            Console.WriteLine(String.Format(KcnsRemoveCentralSiteRes.IDS_USAGE_PARAMETERS, "\n\n\t", "\t"));
        }
    }
}
