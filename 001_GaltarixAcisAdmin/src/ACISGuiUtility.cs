/*
 * Shared static helpers for the administration GUI. They show license and exception message boxes
 * whose title is the product name after token replacement, write errors to the capture log, put
 * list and spin controls into a ready state, and open topics in a compiled help file that sits
 * beside the running assembly. HandleException looks up its text in resources and passes that same
 * message to LogError, so every error it reports is logged whether or not a box is shown.
 * ACISModuleAssignmentForm passes 0xf10a, the value of cm_lOverrideBatchRoutingForBatchClass, to
 * ShowHelp as its topic.
 */
namespace Galtarix.Acis.Admin
{
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.Reflection;
    using System.Windows.Forms;
    using Galtarix.ACIS.ACISConfiguration;
    using Galtarix.ACIS.ACISInterface;
    using Galtarix.RENLETEC.Error;
    using Galtarix.RENLETEC.Log;
    using Galtarix.KHelpFinder;

    public class ACISGuiUtility
    {
        public const int cm_lACIServerRemoteSiteManager = 0xf106;
        public const int cm_lACUserProfileConversionUtility = 0xf107;
        public const int cm_lACIServerSaveAs = 0xf108;
        public const int cm_lRSAPollingSettings = 0xf109;
        public const int cm_lOverrideBatchRoutingForBatchClass = 0xf10a;
        public const int cm_lACIServerRemoteSiteProfilesModules = 0xf10b;
        public const int cm_lACIServerRemoteSiteProfilesStationLicensing = 0xf10c;
        public const int cm_lACIServerRemoteSiteProfilesFiltering = 0xf10d;
        public const int cm_lACIServerRemoteSiteProfilesPolling = 0xf10e;
        public const int cm_lACIServerRemotePollingSettings = 0xf10f;
        public const int cm_lACIServerRemoteSiteProfilesVolumeLicensing = 0xf110;
        public const int cm_lACIServerCentralSiteProfileBatchRouting = 0xf111;
        public const int cm_lACIServerCentralSiteProfileBatchClassOverride = 0xf112;
        public const int cm_lACIServerCentralSiteProfileOverrideBatchRouting = 0xf113;
        public const int cm_lACICentralSiteManager = 0xf114;
        public const int cm_lACIServerRemoteSiteProfilesBusinessContinuity = 0xf115;
        public const int cm_lACICentralSite = 0xf116;
        /// <summary>
        /// A single help helper is created when the type initializes, and every ShowHelp call
        /// shares it.
        /// </summary>
        private static KChmHlp m_oKHelp = new KChmHlpClass();

        public const int cm_lACIServerBatchProcessingPollingSettings = 0xf105;

        internal static void DisplayLicenseError(string strLicenseError)
        {
            MessageBox.Show(strLicenseError, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        /// <summary>
        /// Message text comes from the resource "IDS_" + nCode, so nCode 1234 reads "IDS_1234". Any
        /// exception that is not a DorvolinException is wrapped, so an error code and message are always
        /// available. When silent, no box is shown, but the error is still logged.
        /// </summary>
        public static void HandleException(IWin32Window oOwner, string strErrLoc, int nCode, Exception oException, bool bSilent, DorvolinResourceManager oRes)
        {
            DorvolinException error = null;
            // A silent error goes only to the log, so its parts are joined on one line by a space;
            // a shown error gets a blank line between the resource text and the exception message.
            string strSeparator = bSilent ? " " : "\n\n";
            int nInnerErr = 0;
            string message = oRes.GetString("IDS_" + nCode);
            if (oException is DorvolinException)
            {
                error = (DorvolinException) oException;
                nInnerErr = error.Error;
            }
            else
            {
                // Other exceptions are wrapped with the source "ACISADM", and the inner error
                // number is then read from the wrapper's Error property.
                error = new DorvolinException("ACISADM", oException);
                nInnerErr = error.Error;
            }
            string strText = message + strSeparator + error.Message;
            if (!bSilent)
            {
                MessageBox.Show(oOwner, strText, DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            // A config exception's COM error text goes on a new line of the logged details only;
            // the message box never shows it.
            string comError = (oException is AcisConfigException) ? (Environment.NewLine + ((AcisConfigException) oException).COMError) : string.Empty;
            LogError(nCode, nInnerErr, strErrLoc, message, error.Message + comError, error.StackTrace);
        }

        /// <summary>
        /// When no item is focused or selected, the first item is selected and focused so the list
        /// has a current item; a null or empty list is left as it is.
        /// </summary>
        internal static void ListViewEnter(ListView lvw)
        {
            if (lvw != null)
            {
                bool bHasFocusOrSelection = false;
                foreach (ListViewItem item in lvw.Items)
                {
                    if (item.Focused || item.Selected)
                    {
                        bHasFocusOrSelection = true;
                        break;
                    }
                }
                if (!bHasFocusOrSelection && (lvw.Items.Count > 0))
                {
                    lvw.Items[0].Selected = true;
                    lvw.Items[0].Focused = true;
                }
            }
        }

        public static void LogError(int nErr, int nInnerErr, string strSourceFile, string strErrorMessage, string strDetails, string strCallStack)
        {
            CaptureLog log = new CaptureLog();
            // Only the source name, the inner error number, the message, the details and the stack
            // reach the capture log; the other numeric arguments are passed as zero.
            log.LogError(strSourceFile, 0, nInnerErr, 0, 0, 0, strErrorMessage, strDetails, strCallStack);
        }

        internal static void SelectText(NumericUpDown ctlUpDown)
        {
            // The whole value is selected unless the current cursor is the I-beam, so the
            // selection is skipped while the cursor is over the text.
            if ((ctlUpDown != null) && (Cursor.Current != Cursors.IBeam))
            {
                ctlUpDown.Select(0, ctlUpDown.Text.Length);
            }
        }

        public static void ShowHelp(int lHelpID)
        {
            // The help file is found in the folder of the executing assembly, not in the working
            // directory.
            string directoryName = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string fileName = Path.Combine(directoryName, "KC_kcnserver.chm");
            m_oKHelp.ShowHelp(fileName, lHelpID);
        }

        public ACISGuiUtility()
        {
        }
    }
}
