using System;
using System.Reflection;
using Galtarix.RENLETEC.Log;
using Galtarix.RENLETEC.Error;
using Galtarix.ACIS.KcnsCmdLineUtil;
using Galtarix.ACIService.RestoreBatches;

namespace KcnsRestoreBatches
{
	public class KcnsRestoreBatchesApp
	{
		#region class members
		/// <summary>
		/// Switches accept either a slash or a dash prefix and must match the whole argument, so
		/// "-paths" is not taken as "-path".
		/// </summary>
		private const string cm_strRegXPath = "^[/-]path$";
		private const string cm_strRegXDelete = "^[/-]d$";
		/// <summary>
		/// Matches /?, -?, /h and -h.
		/// </summary>
		private const string cm_strRegXHelp = @"^[/-][\?h]$";
		private const string cm_strRegXUsername = @"^[/-]u$";
		private const string cm_strRegXPassword = @"^[/-]p$";
		private const string cm_strSource = "KcnsRestoreBatchesApp";
		#endregion

		#region methods
		[STAThread]
		public static int Main(string[] args)
		{
            //default exit code to SUCCESS
            KcsnRestoreBatches.StatusEnum nExitCode = KcsnRestoreBatches.StatusEnum.SUCCESS;

            // Anything thrown outside the credential check ends here and maps to E_ERROR, so the
            // process always returns an exit code instead of crashing.
            try
            {
                //Copyright
                Utility.DisplayCopyrightInfo(Assembly.GetExecutingAssembly().GetModules()[0]);

                //{"Path"}
                string strPath = string.Empty;
                if (Utility.FindCmdLineParameter(args, cm_strRegXPath, ref strPath))
                {
                    //{"Username", "Password", "Delete"}
                    string strUserName = string.Empty;
                    string strPassword = string.Empty;
                    bool bDeleteBatches = false;
                    // A missing -u or -p leaves the value empty, and the empty name later selects
                    // the login-required exit code over login-failed.
                    Utility.FindCmdLineParameter(args, cm_strRegXUsername, ref strUserName);
                    Utility.FindCmdLineParameter(args, cm_strRegXPassword, ref strPassword);

                    // The delete switch takes no value; its presence alone turns on deletion after
                    // restore.
                    bDeleteBatches = Utility.FindCmdLineParameter(args, cm_strRegXDelete);

                    //validate user creds, if supplied
                    //if not, exe will attempt to create the necessary file context with logged-in user creds
                    bool bUserValid = false;
                    // Validation failure is caught here so it reports E_LOGIN_VALIDATE rather than
                    // falling through to the generic E_ERROR handler below.
                    try
                    {
                        bUserValid = Utility.ValidateUser(strUserName, strPassword);
                    }
                    catch (Exception e)
                    {
                        //any error validating user return an error - cannot restore batch
                        nExitCode = KcsnRestoreBatches.StatusEnum.E_LOGIN_VALIDATE;
                        string strErrMsg = KcnsRestoreBatchesRes.IDS_ERROR_MSG + e.Message;
                        LogError((int)nExitCode, strErrMsg);
                        return (int)nExitCode;
                    }

                    //all user logins must be validated before restoring a batch
                    //because restore process makes changes on the network
                    if (bUserValid)
                    {
                        //restore batches and restore metadata
                        using (KcsnRestoreBatches restoreBatches = new KcsnRestoreBatches())
                        {
                            // Must be set before RestoreAllBatches, which reads it during the
                            // restore.
                            restoreBatches.DeleteCABedBatches = bDeleteBatches;
                            nExitCode = restoreBatches.RestoreAllBatches(strPath);
                        }
                    }
                    else
                    {
                        // An empty user name means no credentials were given, so the message asks
                        // for them instead of reporting a rejected login.
                        if (strUserName.Length == 0)
                        {
                            nExitCode = KcsnRestoreBatches.StatusEnum.E_LOGIN_REQUIRED;
                            //user credentials are required
                            LogError((int)nExitCode, KcnsRestoreBatchesRes.IDS_LOGIN_REQUIRED);
                        }
                        else
                        {
                            nExitCode = KcsnRestoreBatches.StatusEnum.E_LOGIN_FAILED;
                            LogError((int)nExitCode, KcnsRestoreBatchesRes.IDS_LOGIN_FAILED);
                        }
                    }

                }
                else
                {
                    //usage
                    DisplayUsage();

                    //if only help argument supplied, return SUCCESS
                    if (Utility.FindCmdLineParameter(args, cm_strRegXHelp))
                    {
                        nExitCode = KcsnRestoreBatches.StatusEnum.SUCCESS;
                    }
                    else
                    {
                        //bad parameters supplied, return bad args error code
                        nExitCode = KcsnRestoreBatches.StatusEnum.E_BAD_CMD;
                    }
                }

                return (int)nExitCode;
			}
			catch (Exception e)
			{
                //catch and report any errors occuring in this code
				nExitCode = KcsnRestoreBatches.StatusEnum.E_ERROR;
                string strErrMsg = KcnsRestoreBatchesRes.IDS_ERROR_MSG + e.Message;
                LogError((int)nExitCode, strErrMsg);
				return (int)nExitCode;
			}
		}

        /// <summary>
        ///     Displays the usage.
        /// </summary>
		private static void DisplayUsage()
		{
            //example:
            Console.WriteLine(string.Format(KcnsRestoreBatchesRes.IDS_USAGE_EXAMPLE, "\n\n"));
            Console.WriteLine();
            //available parameters
            Console.WriteLine(DorvolinResourceManager.ReplaceProductTokens(string.Format(KcnsRestoreBatchesRes.IDS_USAGE_PARAMETERS, "\n\n\t", "\t")));
		}


        /// <summary>
        ///     if restore fails, log error
        /// </summary>
        /// <param name="nErrorCode"></param>
        /// <param name="strMessage"></param>
        private static void LogError(int nErrorCode, string strMessage)
        {
            // Errors go both to the console for the operator and to the product log under this
            // tool's source name.
            Console.WriteLine(strMessage);
            CaptureLog log = new CaptureLog();
            log.LogError(cm_strSource, 0, 0, nErrorCode, 0, 0, strMessage, "", "");
        }

		#endregion
	}
}
