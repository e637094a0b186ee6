using System;
using System.Collections;
using System.Text.RegularExpressions;
using System.Xml;

using Galtarix.IKdoLib;

using Galtarix.RENLETEC.Xml;
using Galtarix.RENLETEC.Error;

namespace Galtarix.DBLookup
{
	/// <summary>
	/// DBLookupMgr class
	/// Does lookups in a Oledb/Odbc database and returns the result in an xml string
	/// </summary>
	public class DBLookupMgr
	{
		#region Data Members
		private string m_strURL;
		#endregion

		private Hashtable		m_oCachedLookupHash;

		private DateTime		m_dtmLastClear;

		private TimeSpan		m_oHoursBeforeClear		= TimeSpan.FromHours(1);

		private bool			m_bRunningOnServer		= false;
		private bool			m_bLocationInitialized	= false;

		private const string cm_strModuleID		= "DBLMgr";
		private const string cm_strKEY			= "<checksum-key>";

		#region Public functions
		/// <summary>
		/// Does a lookup in the database and returns the result as an XML string.
		/// </summary>
		/// <param name="strCustomStorage">Database connection info</param>
		/// <param name="strIndexValue">indexValue to lookup in database</param>
		/// <returns></returns>
		public string Lookup(string strCustomStorage, string strIndexValue)
		{
			// The plug-in (042) sends this on unload: drop the cached lookups with their connections.
			if (strCustomStorage == "ClearConnectionCache")
			{
				m_oCachedLookupHash = null;
				return string.Empty;
			}

			bool	bInvariantValue	= false;
			if (strCustomStorage.StartsWith("^"))
			{
				bInvariantValue		= true;
				strCustomStorage	= strCustomStorage.Substring(1);
			}

			//Raise an error if the class is not initialized
			//even if lookup occurs remotely, since, remote database settings are only
			//detected if local lookups are also allowed
			if (!m_bLocationInitialized)
				throw new DBLookupException(this, DBLookupException.ErrorsENUM.UninitializedCallError);

			//Verification for checksum
			if (CustomStorageStringAltered(strCustomStorage))
				throw new DBLookupException(this, DBLookupException.ErrorsENUM.ChecksumError);

			string		strResult	= string.Empty;

			if (null == m_oCachedLookupHash)
			{
				m_oCachedLookupHash = new Hashtable();
				m_dtmLastClear = DateTime.Now.ToUniversalTime();
			}

			CachedLookup	oCachedLookup;
			if (m_oCachedLookupHash.ContainsKey(strCustomStorage))
			{
				oCachedLookup	= (CachedLookup) m_oCachedLookupHash[strCustomStorage];
				strResult		= oCachedLookup.Lookup(strIndexValue, bInvariantValue);
			}
			else
			{
				if (UseRemoteLookup(strCustomStorage)) //instructed to use a remote lookup and a valid remote site was returned
					oCachedLookup = new CachedLookup(CentralSiteURL, strCustomStorage);
				else
					oCachedLookup = new CachedLookup(strCustomStorage, m_bRunningOnServer);
				strResult		= oCachedLookup.Lookup(strIndexValue, bInvariantValue);

			lock(m_oCachedLookupHash.SyncRoot)

				{
					DateTime dtmNow = DateTime.Now.ToUniversalTime();
					if (m_dtmLastClear.AddHours((int) m_oHoursBeforeClear.Hours) < dtmNow)
						TrashOldCache(ref dtmNow);

					if ((string.Empty != strResult) && (!m_oCachedLookupHash.Contains(strCustomStorage)))
					{
						m_oCachedLookupHash.Add(strCustomStorage, oCachedLookup);
					}
				}
			}
			return strResult;
		}

		/// <summary>
		/// Initializes the Lookup manager for local database lookups
		/// </summary>
		/// <param name="bRunningOnServer">Indicates whether or not the object is running on the Scanning Server</param>
		public void Init(bool bRunningOnServer)
		{
			m_bRunningOnServer		= bRunningOnServer;
			m_bLocationInitialized	= true;
		}

		public int GenerateChecksum(string strNode, string strAttribute)
		{
			try
			{
				XmlDocument xmlNode = new XmlDocument();
				xmlNode.LoadXml(strNode);
				XmlNodeList xmlNodeList;

				XmlElement xmlNewNode = xmlNode.DocumentElement;

				xmlNodeList = xmlNewNode.SelectNodes("//*");

				int intNoOfNode = xmlNodeList.Count;

				Regex r = new Regex(@"\s?" + strAttribute + @"=\x22\d*\x22\s?");

				strNode = r.Replace(strNode, string.Empty);

				int intlen = strNode.Length;

				int sum = 0;

				for (int i = 0; i < intlen; i++)
				{
					sum += Convert.ToInt32(Convert.ToChar(strNode.Substring(i,1)));
				}

				int intkeyslength = cm_strKEY.Length;
				int sumkeys = 0;
				for (int j = 0; j < intkeyslength; j++)
				{
					sumkeys += (int)char.GetNumericValue(cm_strKEY, j);
				}

				return (intNoOfNode + intlen + sum + sumkeys + intkeyslength);

			}
			catch(Exception ex)
			{
				throw new DorvolinException(cm_strModuleID, ex);
			}
		}
		#endregion
		#region Private functions

	    /// <summary>
	    /// Verifying for checksum 
	    /// </summary>
	    /// <param name="strCustomStorage"></param>
	    /// <returns></returns>
		private bool CustomStorageStringAltered(string strCustomStorage)
		{
			bool bRetValue = false;

			DataElement xmlCustomStorage = new DataElement();
			xmlCustomStorage.SetXmlString(strCustomStorage);
			string strCheckSum = xmlCustomStorage.GetStringAttribute("DbChecksum");

			if (string.Empty != strCheckSum)
			{
				string strCalcCheckSum = GenerateChecksum(strCustomStorage, "DbChecksum").ToString();
				bRetValue = (strCheckSum != strCalcCheckSum);
			}
			return bRetValue;
		}
		/// <summary>
		/// Returns true if we should make a remote database call.
		/// </summary>
		/// <param name="strCustomStorage"></param>
		/// <returns></returns>
		private bool RemoteLookups(string strCustomStorage)
		{
			DataElement	oConfigNode	= new DataElement();
			oConfigNode.SetXmlString(strCustomStorage);

			DataElement	oDatabaseNode = oConfigNode.FindChildElementByName("Database");
			return (oDatabaseNode.GetBooleanAttribute("ConnectRemotely"));
		}

		/// <summary>
		/// Removes the cache for DBLookupMgr.
		/// </summary><param name="dtmNow">This is a reference to the timestamp in the CachedLookup() function.</param>
		private void TrashOldCache(ref DateTime dtmNow)
		{
			CachedLookup		oLoopLookup;
			ArrayList			connLookupsToRemove			= new ArrayList();

			foreach(DictionaryEntry loopLookup in m_oCachedLookupHash)
			{
				oLoopLookup							= (CachedLookup) m_oCachedLookupHash[loopLookup.Key];
				if (oLoopLookup.LastUsed.Add(m_oHoursBeforeClear) < dtmNow)
					connLookupsToRemove.Add(loopLookup.Key);
			}

			foreach (string strDelete in connLookupsToRemove)
				m_oCachedLookupHash.Remove(strDelete);
		}

		/// <summary>
		/// Called get "\\centralsitename" or "http://centralsitename" when
		/// doing a remote lookup on a local server/workstation.
		/// </summary>
		private string CentralSiteURL
		{
			get
			{
				if (m_strURL == null)
				{
					IKdoDatabase oKdoDB					= new KdoDatabaseClass();
					ComDisposer oKdoDatabaseDisposer	= new ComDisposer(oKdoDB);
					try
					{
						oKdoDB.ActivatePassword = "<activate-password>";

						oKdoDB.Open();
						KdoCommand oKdoCmd						= oKdoDB.GetNewCommand("procGetPrimaryCentralSite", CommandType.ctStoredProcedure);
						ComDisposer oKdoCommandDisposer			= new ComDisposer(oKdoCmd);
						try
						{
							KdoRecordset oKdoRecordset			= oKdoCmd.OpenRecordset();
							using (new ComDisposer(oKdoRecordset))
							{
								if (!oKdoRecordset.EOF)
									m_strURL = oKdoRecordset.get_FieldValueString("SiteURL");							
								else
									m_strURL = string.Empty;
							}
						}
						finally
						{
							oKdoCommandDisposer.Dispose();
						}
					}
					catch(Exception ex)
					{
						throw new DorvolinException(cm_strModuleID, ex);
					}
					finally
					{
						oKdoDatabaseDisposer.Dispose();
					}
				}
				return m_strURL;
			}
		}

		private bool UseRemoteLookup(string strCustomStorage)
		{
			return	(
					//only for a workstation with the XML property="Workstation"
					!m_bRunningOnServer

					//only with these settings for local lookups
					&& RemoteLookups(strCustomStorage)

					//and only if there is a valid remote site specified
					&& (CentralSiteURL.Length > 0)
					);
		}
		#endregion
	}
}
