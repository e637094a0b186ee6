/*
 * Opens the ACIS administration dialogs for COM callers, each either modal or modeless, and
 * returns the dialog result as an int (0 for a modeless form, -1 when the remote polling dialog is
 * refused). Dialogs that edit profiles share one profile manager held in m_oProfileManager. The
 * ProfileManager property creates it on first use, ChangeNotified broadcasts through it when a
 * form reports a change, and Cleanup disposes and clears it in each Show method's finally block.
 * ShowModeless detaches the manager from the field before that finally runs, so the form keeps it
 * until FormClosed.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Resources;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using Galtarix.RENLETEC.Error;
using Galtarix.ACIClient;
using Galtarix.ACIS.ACISConfiguration;

namespace Galtarix.Acis.Admin
{
	/// <summary>
	/// COM entry point. Every Show method except ShowCentralSiteManagerDialog disposes the profile
	/// manager when it ends, or when its non-modal form closes, so each call works on a fresh one.
	/// </summary>
	[Guid("83742874-89FA-4f3b-B981-D46B1F1C256E"), ComVisible(true), ClassInterface(ClassInterfaceType.None), ProgId("ACIAdm.ACISAdminCom")]
	public class ACISAdminCom : IACISAdminCom
	{
		/// <summary>
		/// Null between calls, except after ShowCentralSiteManagerDialog, which leaves its manager
		/// here for the next Show call's Cleanup to dispose.
		/// </summary>
		private IAcisProfileManager m_oProfileManager;

		/// <summary>
		/// The broadcast here depends on an OK result, not on a ChangeNotified flag as in the other
		/// dialogs.
		/// </summary>
		public int ShowCentralSiteManagerDialog()
		{
			using ( CentralSiteManagerForm oDlg = new CentralSiteManagerForm(ProfileManager) )
			{
				DialogResult eDlgRes = oDlg.ShowDialog();
				if(DialogResult.OK == eDlgRes)
				{
					ChangeNotified(true);
				}
				return (int) eDlgRes;
			}
		}

		public int ShowSiteManagerDialog(bool bShowModal)
		{
			int nRet = 0;
			
			try
			{
				// Admin extensions are initialised on the manager before the form is built on it,
				// and a fresh manager is created here if the field is null.
				ProfileManager.InitAdminExtensions();
				ACISSiteForm oFrm = new ACISSiteForm(ProfileManager);
				if (bShowModal)
				{
					using ( oFrm )
					{
						nRet = (int) oFrm.ShowDialog();

						ChangeNotified(oFrm.ChangeNotified);
					}
				}
				else
				{
					// After this returns the field is null, so the finally's Cleanup disposes
					// nothing and the form's manager survives until the form closes; nRet stays 0.
					ShowModeless(oFrm, () => oFrm.ChangeNotified);
				}
			}
			finally
			{
				Cleanup();
			}

			return nRet;
		}
        

		public int ShowProfilePropertiesDialog(bool bShowModal)  
		{
			int nRet = 0;

			try
			{
				ProfileManager.InitAdminExtensions();

				ACISProfileForm frmProf = new ACISProfileForm(ProfileManager);
				if (bShowModal)
				{
					using ( frmProf )
					{
						nRet = (int) frmProf.ShowDialog();

						ChangeNotified(frmProf.ChangeNotified);
					}
				}
				else
				{
					ShowModeless(frmProf, () => frmProf.ChangeNotified);
				}
			}
			finally
			{
				Cleanup();
			}

			return nRet;
		}

		public int ShowRSARemoteDialog(bool bShowModal)
		{
			int nRet = 0;
            Client oClient = null;            
			clsPollingSettings oPollingSettings = null;
			
			try
			{
                oClient = new Client();
                oPollingSettings = oClient.GetPollingSettings();
                
				// Fix for bug-5029661 - If Polling settings not present display message

				if (!oPollingSettings.PollingSettingsPresent)
				{
					//Resource manager object
					ACISCentralAdminRes oRes = new ACISCentralAdminRes();
					MessageBox.Show(oRes.GetString("IDS_6001"), DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					// -1 tells the caller that no form was shown; the same holds when central
					// control is set.
					nRet = -1;
				}
				else if (oPollingSettings.CentralControl) 
				{
					// Resource manager object
					ACISCentralAdminRes oRes = new ACISCentralAdminRes();
					MessageBox.Show(oRes.GetString("IDS_6000"), DorvolinResourceManager.ReplaceProductTokens("{ProductName} Administration"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					nRet = -1;
				}
				else
				{
					ACISRemotePollingSettingsForm oRemoteForm = new ACISRemotePollingSettingsForm();
					if (bShowModal)
					{
						using(oRemoteForm)
						{
							nRet = (int) oRemoteForm.ShowDialog();
						}
					}
					else
					{
						// This form reports no changes, so no broadcast happens when it closes.
						ShowModeless(oRemoteForm, () => false);
					}
				}
			}
			finally
			{
				// Clean up
				if(oPollingSettings != null)
				{
					oPollingSettings = null;
				}

				// The Client is disposed on every path, including when GetPollingSettings throws.
				if(oClient != null)
				{
					oClient.Dispose();
					oClient = null;

				}
			
				Cleanup();
			}
			return nRet;
		}
		
		public int ShowBatchStatusSettingDialog(bool bShowModal)
		{
			int nRet = 0;

			try
			{
				ACISBatchProcessingPollingSettingsForm oBatchStatusSettingsForm = new ACISBatchProcessingPollingSettingsForm();
				if (bShowModal)
				{
					using(oBatchStatusSettingsForm)
					{
						nRet = (int) oBatchStatusSettingsForm.ShowDialog();
					}
				}
				else
				{
					ShowModeless(oBatchStatusSettingsForm, () => false);
				}
			}
			finally
			{
				Cleanup();
			}

			return nRet;
		}

		public int ShowCentralSiteProfileDialog(bool bShowModal)
		{
			int nRet = 0;
			
			try
			{
				ProfileManager.InitAdminExtensions();
				ACISCentralSiteProfileForm oFrm = new ACISCentralSiteProfileForm(ProfileManager);
				if (bShowModal)
				{
					using ( oFrm )
					{
						nRet = (int) oFrm.ShowDialog();

						ChangeNotified(oFrm.ChangeNotified);
					}
				}
				else
				{
					ShowModeless(oFrm, () => oFrm.ChangeNotified);
				}
			}
			finally
			{
				Cleanup();
			}

			return nRet;
		}

		/// <summary>
		/// A non-modal form keeps the current profile manager until it closes; then services are
		/// told of a change the form reports, and the manager is disposed. The form disposes itself.
		/// </summary>
		private void ShowModeless(Form oFrm, Func<bool> fnChangeNotified)
		{
			IAcisProfileManager oFormProfileManager = m_oProfileManager;
			oFrm.FormClosed += delegate(object sender, FormClosedEventArgs e)
			{
				// The handler swaps the form's manager back in so ChangeNotified and Cleanup act
				// on it, then restores whatever manager a later call may have put in the field
				// meanwhile.
				IAcisProfileManager oPrevious = m_oProfileManager;
				m_oProfileManager = oFormProfileManager;
				ChangeNotified(fnChangeNotified());
				Cleanup();
				m_oProfileManager = oPrevious;
			};
			oFrm.Show();
			// Clearing the field hands the manager to the handler; the next ProfileManager access
			// creates a new one.
			m_oProfileManager = null;
		}

		private void ChangeNotified(bool bNeedToNotifyServices)
		{
			if(bNeedToNotifyServices)
			{
				try
				{
					ProfileManager.BroadcastChangeNotification();
				}
				catch(AcisConfigException eAcisConfig)				
				{
					// A broadcast failure is logged, not rethrown, so the dialog result still
					// reaches the caller.
					ACISGuiUtility.LogError(eAcisConfig.Error, 0,
						eAcisConfig.Source, eAcisConfig.Message, eAcisConfig.Message, eAcisConfig.StackTrace);
				}
			}
		}


		private IAcisProfileManager ProfileManager
		{
			get
			{
				if (m_oProfileManager == null)
				{
					m_oProfileManager = new AcisProfileManager();
				}

				return m_oProfileManager;
			}
		}

		private void Cleanup()
		{
			if (m_oProfileManager != null)
			{
				m_oProfileManager.Dispose();
				m_oProfileManager = null;
			}
		}
	}
}
