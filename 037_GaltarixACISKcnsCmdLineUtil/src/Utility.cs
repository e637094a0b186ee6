using System;
using System.Reflection;
using System.Diagnostics;
using System.Text.RegularExpressions;
using Galtarix.RENLETEC.Error;
using Galtarix.PFCapture;

namespace Galtarix.ACIS.KcnsCmdLineUtil
{
    public class Utility
    {        
        /// <summary>
        /// Marker placed in strVal to mean the switch takes no value, so a caller passing this
        /// exact text gets the no-value behavior.
        /// </summary>
        private const string cm_strParamWithNoValue = "PARAMETER_WITH_NO_VALUE";               

        public static bool ValidateUser(string strUsername, string strPassword)
        {
            bool bRet = false;

            bool bSuppressGUI = false;

            // A non-empty username turns off the shared profile model, which has to happen before
            // InitProfileCapture runs.
            bool bSkipLogon = (strUsername.Length==0)?(false):(true);

            using(ProfileCapture pcObject = new ProfileCapture())
            {
                if (bSkipLogon)
                    pcObject.SharedUserProfileModel = false;

                pcObject.InitProfileCapture();
                // When no login is required, the credentials are blanked before validation.
                if (!pcObject.RequiresLogin())
                {
                    strUsername = string.Empty;
                    strPassword = string.Empty;
                }

                bRet = pcObject.ValidateUser(bSuppressGUI, strUsername, strPassword);

                // Even a successful logon yields false unless the user has view rights on batch
                // class tables.
                if(!pcObject.HasRight(TableType.ttBatchClass, ((int)ProfileRight.prViewTable).ToString("d")))
                    bRet = false;
            }

            return bRet;
        }

        public static void DisplayCopyrightInfo(Module oMod)
        {
            FileVersionInfo fv = FileVersionInfo.GetVersionInfo(oMod.FullyQualifiedName);

            String s = oMod.Name + " - " + fv.ProductName + " " + fv.ProductVersion;
            
            Console.WriteLine("");
            // Product name and abbreviation text is first swapped for tokens and then filled in by
            // ReplaceProductTokens, so for example "KCN" becomes "{ProductAbbreviation}N" before
            // the replacement.
            Console.WriteLine(DorvolinResourceManager.ReplaceProductTokens(s.Replace("Galtarix Capture", "{ProductName}").Replace("KCN", "{ProductAbbreviation}N")));
            Console.WriteLine(DorvolinResourceManager.ReplaceProductTokens(fv.FileDescription.Replace("Galtarix Capture", "{ProductName}").Replace("KCN", "{ProductAbbreviation}N")));

    String strCopyright = fv.LegalCopyright;

    // translate © to (c).
    if(strCopyright.IndexOf('©') >= 0) {
      strCopyright = strCopyright.Replace("©", "(c)");
    }

    Console.WriteLine(strCopyright);
            
    Console.WriteLine("");
        }

        public static bool FindCmdLineParameter(string[] args, string strRegEx, ref string strVal)
        {
            bool bRet = false;

            for (int i = 0; i < args.Length; i++)
            {
                // Only the first matching argument counts, and IsMatch finds the pattern anywhere
                // in it, so "-u" also matches "-user" unless the pattern is anchored.
                if (Regex.IsMatch(args[i], strRegEx, RegexOptions.IgnoreCase))
                {
                    if (strVal.Equals(cm_strParamWithNoValue))
                    {
                        bRet = true;
                    }
                    else
                    {
                        // If the matching switch is the last argument, the method returns false
                        // and leaves strVal unchanged.
                        if (i < args.Length - 1)
                        {
                            strVal = args[i+1];
                            bRet = true;
                        }
                    }
                    break;
                }
            }

            return bRet;
        }

        public static bool FindCmdLineParameter(string[] args, string strRegEx)
        {
            string strVal = cm_strParamWithNoValue;

            return FindCmdLineParameter(args, strRegEx, ref strVal);
        }       
    }
}
