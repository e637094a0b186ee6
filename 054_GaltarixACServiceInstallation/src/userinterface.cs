using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;
using System.Resources;
using Galtarix.ACService.Utility;

namespace Galtarix.ACService.Installation
{
	/// <summary>
	/// Implementation of user interface.  
	/// </summary>
	internal class UserInterface
	{
		/// <summary>
		/// Indicates whether user interface should not display any messages
		/// </summary>
		private bool m_bSilent;
		/// <summary>
		/// Singleton instance
		/// </summary>
		private static UserInterface sm_oUserInterfaceSingleton;

		private UserInterface()
		{
		}

		/// <summary>
		/// Returns singleton object
		/// </summary>
		public static UserInterface GetUI()
		{
			// The instance is created lazily without locking. This depends on the tool using a
			// single thread.
			if (sm_oUserInterfaceSingleton == null)
			{
				sm_oUserInterfaceSingleton = new UserInterface();
			}
			return sm_oUserInterfaceSingleton;
		}

		/// <summary>
		/// Indicates whether user interface should display any messages
		/// </summary>
		/// <remarks>
		/// Idea being that perhaps a component might be embellished to do something
		/// interesting/special based on this flag.  
		/// </remarks>
		public bool Silent
		{
			get
			{
				return m_bSilent;
			}
			// Set by the /S switch. It suppresses DisplayMessage and DisplayDisableNotification,
			// but not DisplayUsage.
			set
			{
				m_bSilent = value;
			}
		}

		/// <summary>
		/// Displays usage screen
		/// </summary>
		public void DisplayUsage()
		{
			FileVersionInfo myFileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
			string strMessage = myFileVersionInfo.LegalCopyright;
			strMessage += "\n\n";
			strMessage += new ACSvcUtlRes().GetString("HelpPrompt");

			MessageBox.Show(null, strMessage, new ACSvcUtlRes().GetString("MessageCaption"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
		}

		/// <summary>
		/// Displays message
		/// </summary>
		public void DisplayMessage(string strMessage)
		{
			// In silent mode, errors are not shown at all. They reach only Trace and, through
			// OnException, the optional /I file.
			if (!m_bSilent)
			{
				FileVersionInfo myFileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
				MessageBox.Show(null, strMessage, new ACSvcUtlRes().GetString("MessageCaption"), MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// Displays notification saying a services has been disabled
		/// </summary>
		/// <param name="strDisplayName">service component display name</param>
		public void DisplayDisableNotification(string strDisplayName)
		{
			if (!m_bSilent)
			{
				FileVersionInfo myFileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
				string strMesssage = string.Format(new ACSvcUtlRes().GetString("DisableMessage"), strDisplayName);
				MessageBox.Show(strMesssage, new ACSvcUtlRes().GetString("MessageCaption"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
		}
	}
}
