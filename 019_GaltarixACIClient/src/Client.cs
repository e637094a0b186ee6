// Stands in for the ACI client component (COM class Client of the type library above), the
// remote site's internet client, whose native code is not here. It does what its callers need
// (ACIRsa.exe: ActivateRSA) through the remote-site network client of Galtarix.ACIS.Remote.
using System;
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

		private static string GetPrimaryCentralSiteURL()
		{
			KdoDatabase oDatabase = new KdoDatabase();
			oDatabase.Open();
			try
			{
				KdoRecordset oRs = oDatabase.GetNewCommand("procGetPrimaryCentralSite", CommandType.ctStoredProcedure).OpenRecordset();
				if (oRs.EOF)
					throw new InvalidOperationException("This remote site has no primary central site.");
				return oRs.get_FieldValueString("SiteURL");
			}
			finally
			{
				oDatabase.Close();
			}
		}

		/// <summary>The component holds nothing between calls.</summary>
		public void Dispose()
		{
		}
	}
}
