using System;
using System.Diagnostics;
using System.Text;
using System.Windows.Forms;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Log;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Resource manager for the report viewer strings and messages.
	/// </summary>
	public class ReportViewerRes : Galtarix.RENLETEC.Error.DorvolinResourceManager
	{
		private static readonly string cm_strModuleID = "RPTVIEW";
		/// <summary>
		/// Compared against the COM error code with its upper bits masked off; see
		/// IsDatabaseNotInstalledError.
		/// </summary>
		private const int cm_nErrDatabaseNotInstalled = 4140;

		/// <summary>
		/// Constructs a new report viewer resource manager instance.
		/// </summary>
		public ReportViewerRes() : base("Galtarix.AscentCapture.ReportViewer.ReportViewerRes") {}

		#region Company specific Resources
		/// <summary>
		/// The Application Title 
		/// </summary>
		public static string ApplicationTitle { get { return ReplaceProductTokens("{ProductName} Report Viewer"); } }

		#endregion

		#region InsertCDForm resources

		/// <summary>
		/// The CD Title for the Insert CD form.
		/// </summary>
		public static string InsertCDTitle { get { return LoadString("InsertCDTitle"); } }

		/// <summary>
		/// The CD message for the Insert CD form.
		/// </summary>
		public static string InsertCDMessage { get { return LoadString("InsertCDMessage"); } }

		#endregion

		#region ZoomForm resources

		/// <summary>
		/// The title string for the Zoom form.
		/// </summary>
		public static string ZoomFormTitle { get { return LoadString("ZoomFormTitle"); } }

		/// <summary>
		/// The title string for the Zoom form's label.
		/// </summary>
		public static string ZoomFormLabel { get { return LoadString("ZoomFormLabel"); } }

		#endregion

		#region GoToForm resources

		/// <summary>
		/// The title string for the Go To form.
		/// </summary>
		public static string GoToFormTitle { get { return LoadString("GoToFormTitle"); } }

		/// <summary>
		/// The title string for the Go To form's label.
		/// </summary>
		public static string GoToFormLabel { get { return LoadString("GoToFormLabel"); } }

		#endregion

		/// <summary>
		/// Loads the description for a Date Range.
		/// </summary>
		/// <param name="eRangeType">The date range type.</param>
		/// <returns>The description of the date range.</returns>
		internal static string GetDateRangeDescription(DateRangeItem.DateRangeEnum eRangeType) { return LoadString("DateRangeDesc" + ((int)eRangeType).ToString()); }

		/// <summary>
		/// This method displays a confirmation message for the delete button
		/// </summary>
		/// <returns>user's response.</returns>
		public static DialogResult ShowConfirmDeleteQuestion() { return ShowMessage(LoadString("ConfirmDelete"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2); }

		/// <summary>
		/// This method displays a delete through confirmation message for the delete button
		/// </summary>
		/// <param name="dtmThrough">The through date.</param>
		/// <returns>user's response.</returns>
		public static DialogResult ShowConfirmDeleteThroughQuestion(System.DateTime dtmThrough) { StringBuilder strMsg = new StringBuilder(); strMsg.AppendFormat(LoadString("ConfirmDeleteThrough"), dtmThrough.ToShortDateString()); return ShowMessage(strMsg.ToString(), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2); }

		/// <summary>
		/// displays the message for missing Crystal Reports Viewer components.
		/// </summary>
		/// <returns>user's response.</returns>
		public static DialogResult ShowMissingComponentsQuestion() { return ShowMessage(LoadString("MissingComponents"), MessageBoxButtons.YesNo, MessageBoxIcon.Question); }

		/// <summary>
		/// displays the message for a missing search text.
		/// </summary>
		/// <returns>user's response.</returns>
		public static DialogResult ShowSearchTextNotFoundWarning() { return ShowMessage(LoadString("SearchTextNotFound"), MessageBoxIcon.Warning); }

		/// <summary>
		/// displays a message that the export completed
		/// </summary>
		/// <returns>user's response.</returns>
		public static DialogResult ShowExportComplete() { return MessageBox.Show(LoadString("ExportComplete"), LoadString("ExportDialogTitle"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk); }

		/// <summary>
		/// Determines if the database isn't installed `error.
		/// </summary>
		/// <param name="oComException">The COM exception to check.</param>
		/// <returns>True if the exception code equals ERROR_DATABASE_NOT_INSTALLED.</returns>
		public static bool IsDatabaseNotInstalledError(System.Runtime.InteropServices.COMException oComException) 
		{ 
			// Keeps only the low 15 bits, dropping the severity and facility bits of the HRESULT,
			// so any COM error whose low bits equal 4140 counts as a match.
			int nErrorCode = oComException.ErrorCode & 0x7FFF;
			return nErrorCode == cm_nErrDatabaseNotInstalled; 
		}
		/// <summary>
		/// displays and logs the error that the database isn't installed
		/// </summary>
		/// <param name="oComException">The COM exception that generated this error.</param>
		/// <returns>user's response.</returns>
		public static DialogResult ShowDatabaseNotInstalledError(System.Runtime.InteropServices.COMException oComException) 
		{ 
			int nID = cm_nErrDatabaseNotInstalled;
			// The wrapper is built only to read its Error value for the log entry.
			DorvolinException oException = new DorvolinException(cm_strModuleID, oComException);

			// Logged under the fixed ID 4140 instead of the code carried by the exception.
			LogMessage(oComException.Message, nID, oException.Error);
			return ShowMessage(oComException.Message, MessageBoxButtons.OK, MessageBoxIcon.Error); 
		}

		/// <summary>
		/// Shows the user a unknown application error.
		/// </summary>
		/// <param name="oException">The exception to log.</param>
		/// <returns>the user's response.</returns>
		public static DialogResult ShowApplicationError(System.Exception oException) 
		{ 
			int nID = (int) ErrorMessageIDs.UnknownApplicationError;
			// The blank line separates the localized text from the exception details that follow
			// it.
			string strMsg = LoadString(nID) + System.Environment.NewLine + System.Environment.NewLine;
			DorvolinException oDorvolinException = new DorvolinException(cm_strModuleID, oException);

			// The log gets the full exception text, with type and stack, while the user sees only
			// its Message.
			LogMessage(strMsg + oException.ToString(), nID, oDorvolinException.Error);
			return ShowMessage(strMsg + oException.Message, MessageBoxButtons.OK, MessageBoxIcon.Error); 
		}

		/// <summary>
		/// Error displayed when the user doesn't have to rights to view and/or run reports.
		/// </summary>
		/// <returns>user's response.</returns>
		public static DialogResult ShowNoRightsError() { return ShowErrorMessage("NoRights"); }

		/// <summary>
		/// Error displayed when the user doesn't have Admin rights to generate reports.
		/// </summary>
		/// <returns>user's response.</returns>
		public static DialogResult ShowNoAdminRightsError() { return ShowErrorMessage("NoAdminRights"); }

		/// <summary>
		/// Error display when an error occurs generating a report.
		/// </summary>
		/// <param name="strReportName">The name of the report that the error occurred on.</param>
		/// <param name="oException">The exception generated by the error.</param>	
		/// <param name="eButtons">The buttons e.g. MessageBoxButtons.OK, MessageBoxButtons.YesNo</param>
		/// <returns>user's response.</returns>
		public static DialogResult ShowReportError(string strReportName, System.Exception oException, System.Windows.Forms.MessageBoxButtons eButtons) 
		{ 
			int nID = (int) ErrorMessageIDs.DisplayReportError;
			string strMsg = string.Format(LoadString(nID), strReportName) + System.Environment.NewLine + System.Environment.NewLine;
			DorvolinException oDorvolinException = new DorvolinException(cm_strModuleID, oException);

			// Same split as ShowApplicationError: full details go to the log, the short message
			// goes to the dialog.
			LogMessage(strMsg + oException.ToString(), nID, oDorvolinException.Error);
			return ShowMessage(strMsg + oException.Message, eButtons, MessageBoxIcon.Error); 
		}

		/// <summary>
		/// Error display when an error occurs loading a report.
		/// </summary>
		/// <param name="strReportName">The name of the report that the error occurred on.</param>
		/// <param name="oException">The exception generated by the error.</param>
		public static void ShowLoadReportError(string strReportName, System.Exception oException)
		{
			int nID = (int) ErrorMessageIDs.LoadReportError;
			string strMsg = string.Format(LoadString(nID), strReportName) + System.Environment.NewLine + System.Environment.NewLine;
			DorvolinException oDorvolinException = new DorvolinException(cm_strModuleID, oException);

			LogMessage(strMsg + oException.ToString(), nID, oDorvolinException.Error);
			// The user's response is ignored, since only an OK button is offered.
			ShowMessage(strMsg + oException.Message, MessageBoxButtons.OK, MessageBoxIcon.Error); 
		}

		/// <summary>
		/// Error displayed when an invalid number is enter in a filter.
		/// </summary>
		/// <param name="nMinimum">The minimum value.</param>
		/// <param name="nMaximum">The maximum value.</param>
		public static DialogResult ShowInvalidValueError(decimal nMinimum, decimal nMaximum) 
		{ 
			string strMsg = string.Format(LoadString("InvalidValueError"), nMinimum.ToString(), nMaximum.ToString());

			return ShowMessage(strMsg, MessageBoxIcon.Error); 
		}

		/// <summary>
		/// Error displayed when an Invalid Date Range is entered.
		/// </summary>
		public static DialogResult ShowDateRangeInvalidError() { return ShowErrorMessage("DateRangeInvalid"); }

		/// <summary>
		/// Log when a required report paramater isn't found.
		/// </summary>
		/// <param name="strReportName">Name of the report that bad parameters were found on.</param>
		/// <param name="strParamaterName">Found item name.</param>
		public static void LogParameterMissing(string strReportName, string strParamaterName) 
		{ 
			int nID = (int) ErrorMessageIDs.ParameterMissing;

			// Zero is passed as the Crystal error code because no exception is involved here.
			LogMessage(string.Format(LoadString(nID), strReportName, strParamaterName), nID, 0);
		}

		/// <summary>
		/// Log when the user deletes the statistics for all time.
		/// </summary>
		public static void LogStatsDeleted() 
		{ 
			int nID = (int) ErrorMessageIDs.AllStatsDeleted;

			LogMessage(LoadString(nID), nID, 0);
		}

		/// <summary>
		/// Log when the user deletes the statistics for a specified date.
		/// </summary>
		/// <param name="dtmThrough">The through date.</param>
		public static void LogStatsDeletedThrough(System.DateTime dtmThrough) 
		{ StringBuilder strMsg = new StringBuilder(); strMsg.AppendFormat(LoadString((int) ErrorMessageIDs.StatsDeletedThru), dtmThrough.ToShortDateString()); LogMessage(strMsg.ToString(), (int) ErrorMessageIDs.StatsDeletedThru, 0); }

		#region Private methods

		#region Load methods

		internal static string LoadString(string strName)
		{
			// A new manager is built on every call; there is no cached instance.
			ReportViewerRes oNewInstance = new ReportViewerRes();
			return oNewInstance.GetString(strName);
		}

		internal static string LoadString(int nID)
		{
			ReportViewerRes oNewInstance = new ReportViewerRes();
			return oNewInstance.GetString(nID);
		}

		#endregion

		#region Display Message methods

		/// <summary>
		/// Displays a text message.
		/// </summary>
		/// <param name="strMsg">the message to display.</param>
		/// <param name="oButtons">The buttons e.g. MessageBoxButtons.OK, MessageBoxButtons.YesNo.</param>
		/// <param name="oIcon">The Icon e.g. MessageBoxIcon.Hand, MessageBoxIcon.Information </param>
		/// <param name="oButton">The Default button to select e.g. MessageBoxDefaultButton.Button1, MessageBoxDefaultButton.Button2"</param>
		/// <returns>the user's response.</returns>
		private static DialogResult ShowMessage(string strMsg, MessageBoxButtons oButtons, MessageBoxIcon oIcon, MessageBoxDefaultButton oButton)
		{
			return MessageBox.Show(strMsg, ApplicationTitle, oButtons, oIcon, oButton);
		}

		/// <summary>
		/// Displays a text message.
		/// </summary>
		/// <param name="strMsg">the message to display.</param>
		/// <param name="oButtons">The buttons e.g. MessageBoxButtons.OK, MessageBoxButtons.YesNo.</param>
		/// <param name="oIcon">The Icon e.g. MessageBoxIcon.Hand, MessageBoxIcon.Information </param>
		/// <returns>the user's response.</returns>
		private static DialogResult ShowMessage(string strMsg, MessageBoxButtons oButtons, MessageBoxIcon oIcon) 
		{
			return ShowMessage(strMsg, oButtons, oIcon, MessageBoxDefaultButton.Button1);

		}

		/// <summary>
		/// Displays a text message.
		/// </summary>
		/// <param name="strMsg">the message to display.</param>
		/// <param name="oIcon">The Icon e.g. MessageBoxIcon.Hand, MessageBoxIcon.Information </param>
		/// <returns>the user's response.</returns>
		private static DialogResult ShowMessage(string strMsg, MessageBoxIcon oIcon)
		{ 
			return ShowMessage(strMsg, MessageBoxButtons.OK, oIcon);
		}

		/// <summary>
		/// Displays a error message from the resource file.
		/// </summary>
		/// <param name="strResourceName">name of the resource message to display.</param>
		/// <returns>the user's response.</returns>
		private static DialogResult ShowErrorMessage(string strResourceName) { return ShowMessage(LoadString(strResourceName), MessageBoxIcon.Error); }

		#endregion

		/// <summary>
		/// Logs an error to the Ascent Capture error log with the error string displayed in the App Log Viewer.
		/// </summary>
		/// <param name="strMsg">The message to log.</param>
		/// <param name="nErr">The Error code to associate with the error.</param>
		/// <param name="nCrystalErr">The Crystal Error code to associate with the error.</param>
		private static void LogMessage(string strMsg, int nErr, int nCrystalErr)
		{
			CaptureLog oLog = new CaptureLog();

			// Fallback name taken from the caller's frame, one level up; it is used whenever the
			// stack trace parsing below fails or finds too few frames.
			string strModuleName = new StackFrame(1,true).ToString();

			try
			{
				// Skips this frame. The split on tabs and Substring(3) expect each frame to look
				// like "at Name...", so the leading "at " is cut off; any other layout either
				// throws, which the empty catch absorbs, or yields a different name.
				string strTrace = new StackTrace(1).ToString().Trim();
				string[] arrStackFrames = strTrace.Split('\t');
				if (arrStackFrames.Length > 1)
					strModuleName = arrStackFrames[1].Trim().Substring(3);
			}
			catch (System.Exception) {}

			// Lets strip out the new lines since they don't work very well in the App log viewer.
			oLog.LogError(strModuleName, 0, 0, nErr, nCrystalErr, 0, strMsg.Replace(System.Environment.NewLine, string.Empty), "", "");
		}
		#endregion

		#region Private Structs/Enums
		/// <summary>
		/// The values run on from 101: ParameterMissing is 102 and LoadReportError is 106. They
		/// double as resource string IDs and logged error codes, so adding members in the middle
		/// shifts the IDs of all later ones.
		/// </summary>
		private enum ErrorMessageIDs
		{
			UnknownApplicationError = 101,
			ParameterMissing,
			AllStatsDeleted,
			StatsDeletedThru,
			DisplayReportError,
			LoadReportError
		}

		/// <summary>
		/// Enumeration that provides information on the different help sections in ReportViewer.
		/// </summary>
		public enum HelpIDs
		{
			/// <summary>
			/// Help context IDs in one consecutive block, 0xDC00 to 0xDC07.
			/// </summary>
			AboutBoxForm	= 0xDC00,
			ZoomForm		= 0xDC01,
			GoToForm		= 0xDC02,
			ParametersForm	= 0xDC03,
			FindForm		= 0xDC04,
			SelectReportForm = 0xDC05,
			DeleteStatsForm = 0xDC06,
			ReportViewerForm= 0xDC07
		}
		#endregion
	}
}
