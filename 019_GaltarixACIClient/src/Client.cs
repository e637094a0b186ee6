// Stands in for the ACI client component (COM class Client of the type library above), the
// remote site's internet client, whose native code is not here. It does what its callers need:
// ACIRsa.exe's ActivateRSA, through the remote-site network client of Galtarix.ACIS.Remote, and
// the administration dialogs' (001) GetPollingSettings and SetPollingSettings, kept in the system
// database; AppInit's (012) SetUserCredentials, CentralSiteChangeCheck and Activate, which make a
// central site this remote site's primary one.
using System;
using Galtarix.ACIS.ACISInterface;
using Galtarix.ACIS.Remote;
using Galtarix.AbsDB;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;

namespace Galtarix.ACIClient
{
	public class Client : IDisposable
	{
		private const string cm_strModule = "ACIClient";

		/// <summary>
		/// Activates the remote site agent: the primary central site (procGetPrimaryCentralSite)
		/// gives this site its feature activation for a challenge, which goes to the licence
		/// server. A failure comes back as a COM error, as from the component.
		/// </summary>
		public void ActivateRSA()
		{
			try
			{
				ACINetworkClient oNetwork = new ACINetworkClient();
				oNetwork.URL = GetPrimaryCentralSiteURL();
				AbsSiteInfo oSite = new CAbsLoginClass().SiteInfo;
				oNetwork.SiteGuid = oSite.SiteGUID;
				oNetwork.SiteName = oSite.SiteName;
				oNetwork.SiteID = oSite.SiteID;
				oNetwork.StationID = AscentInfo.StationID;

				int nChallenge = new Random().Next();
				int nResponse = nChallenge;
				string strActivation = oNetwork.GetFeatureActivation(ref nResponse);
				using (LicClientConnection oLicense = new LicClientConnection())
				{
					oLicense.Init(cm_strModule);
					oLicense.SetRemoteActivationCode(strActivation, nChallenge, nResponse);
				}
			}
			catch (Exception e)
			{
				DorvolinException.RethrowAsCOMException(e, cm_strModule);
			}
		}

		/// <summary>Does the work on the system database, opened for it and closed after.</summary>
		private static T WithDatabase<T>(Func<KdoDatabase, T> oWork)
		{
			KdoDatabase oDatabase = new KdoDatabase();
			oDatabase.Open();
			try
			{
				return oWork(oDatabase);
			}
			finally
			{
				oDatabase.Close();
			}
		}

		/// <summary>Reads the primary central site's row (procGetPrimaryCentralSite; EOF when there is none).</summary>
		private static T ReadPrimaryCentralSite<T>(Func<KdoRecordset, T> oRead)
		{
			return WithDatabase(oDatabase => oRead(oDatabase.GetNewCommand("procGetPrimaryCentralSite", CommandType.ctStoredProcedure).OpenRecordset()));
		}

		private static string GetPrimaryCentralSiteURL()
		{
			return ReadPrimaryCentralSite(oRs =>
			{
				if (oRs.EOF)
					throw new InvalidOperationException("This remote site has no primary central site.");
				return oRs.get_FieldValueString("SiteURL");
			});
		}

		/// <summary>
		/// This site's polling settings (table AcisPollingSettings of the system database);
		/// PollingSettingsPresent is false while the central site has given it none.
		/// </summary>
		public clsPollingSettings GetPollingSettings()
		{
			clsPollingSettingsClass oSettings = new clsPollingSettingsClass();
			return WithDatabase(oDatabase =>
			{
				KdoRecordset oRs = oDatabase.OpenRecordset("SELECT * FROM AcisPollingSettings");
				if (!oRs.EOF)
				{
					oSettings.InteractivePollingInterval = oRs.get_FieldValueLong("InteractivePollingInterval");
					oSettings.PollingSettingsPresent = oRs.get_FieldValue("RSAPollingInterval") != null;
				}
				if (oSettings.PollingSettingsPresent)
				{
					oSettings.CentralControl = oRs.get_FieldValueLong("CentralControl") != 0;
					oSettings.RSAPollingStart = Convert.ToDateTime(oRs.get_FieldValue("RSAPollingStart"));
					oSettings.RSAPollingInterval = oRs.get_FieldValueLong("RSAPollingInterval");
					oSettings.RSARetryInterval = oRs.get_FieldValueLong("RSARetryInterval");
					oSettings.RSARetryMax = oRs.get_FieldValueLong("RSARetryMax");
					oSettings.RSAStatusPollingInterval = oRs.get_FieldValueLong("RSAStatusPollingInterval");
				}
				return (clsPollingSettings)oSettings;
			});
		}

		/// <summary>Keeps the settings as this site's polling settings.</summary>
		public void SetPollingSettings(ref clsPollingSettings oSettings)
		{
			clsPollingSettings oGiven = oSettings;
			WithDatabase(oDatabase =>
			{
				KdoCommand oCommand = oDatabase.GetNewCommand("INSERT OR REPLACE INTO AcisPollingSettings (AcisPollingSettingsID, CentralControl, " +
					"RSAPollingStart, RSAPollingInterval, RSARetryInterval, RSARetryMax, RSAStatusPollingInterval, InteractivePollingInterval) " +
					"VALUES (1, @Central, @Start, @Poll, @Retry, @RetryMax, @Status, @Interactive)");
				bool bPresent = oGiven.PollingSettingsPresent;
				oCommand.AddParameter("Central", bPresent ? (object)oGiven.CentralControl : null);
				oCommand.AddParameter("Start", bPresent ? (object)oGiven.RSAPollingStart : null);
				oCommand.AddParameter("Poll", bPresent ? (object)oGiven.RSAPollingInterval : null);
				oCommand.AddParameter("Retry", bPresent ? (object)oGiven.RSARetryInterval : null);
				oCommand.AddParameter("RetryMax", bPresent ? (object)oGiven.RSARetryMax : null);
				oCommand.AddParameter("Status", bPresent ? (object)oGiven.RSAStatusPollingInterval : null);
				oCommand.AddParameter("Interactive", oGiven.InteractivePollingInterval);
				return oCommand.Execute(false);
			});
		}

		private string m_strUserName = "";
		private string m_strPassword = "";

		/// <summary>
		/// The web server account of the calls to a central site; the password as the network client
		/// keeps it (encrypted). An empty name: no account.
		/// </summary>
		public void SetUserCredentials(string strUserName, string strPassword)
		{
			m_strUserName = strUserName;
			m_strPassword = strPassword;
		}

		/// <summary>
		/// Checks a change to the central site at strNewUrl, which must answer with its site
		/// information: gives its name when it is another site than the primary central site, empty
		/// when it is the same one or there is none yet.
		/// </summary>
		public string CentralSiteChangeCheck(string strNewUrl)
		{
			try
			{
				IACIRemoteInfo oSite = GetCentralSiteInfo(strNewUrl);
				return ReadPrimaryCentralSite(oRs => oRs.EOF || new Guid(oRs.get_FieldValueString("SiteGUID")) == oSite.SiteGuid ? "" : oSite.SiteName);
			}
			catch (Exception e)
			{
				DorvolinException.RethrowAsCOMException(e, cm_strModule);
				return null;
			}
		}

		/// <summary>
		/// Activates this remote site at the central site at strUrl: that site becomes the primary
		/// central site (table AcisCentralSite) in place of any other, the one ActivateRSA asks.
		/// </summary>
		public void Activate(string strUrl)
		{
			try
			{
				IACIRemoteInfo oSite = GetCentralSiteInfo(strUrl);
				WithDatabase(oDatabase =>
				{
					KdoCommand oCommand = oDatabase.GetNewCommand("DELETE FROM AcisCentralSite WHERE IsPrimary = 1 OR SiteGUID = @SiteGUID; " +
						"INSERT INTO AcisCentralSite (SiteGUID, SiteName, SiteURL, IsPrimary) VALUES (@SiteGUID, @SiteName, @SiteURL, 1)");
					oCommand.AddParameter("SiteGUID", oSite.SiteGuid.ToString("B").ToUpperInvariant());
					oCommand.AddParameter("SiteName", oSite.SiteName);
					oCommand.AddParameter("SiteURL", strUrl);
					return oCommand.Execute(false);
				});
			}
			catch (Exception e)
			{
				DorvolinException.RethrowAsCOMException(e, cm_strModule);
			}
		}

		private IACIRemoteInfo GetCentralSiteInfo(string strUrl)
		{
			ACINetworkClient oNetwork = new ACINetworkClient();
			oNetwork.UserAccountInfo(m_strUserName, m_strPassword);
			return oNetwork.GetCentralSiteInfo(strUrl);
		}

		/// <summary>The component holds nothing between calls.</summary>
		public void Dispose()
		{
		}
	}
}
