using System;
using System.Collections;
using System.Globalization;

using Galtarix.RENLETEC.Xml;
using Galtarix.RENLETEC.Error;

using Galtarix.ACIS.Remote;

namespace Galtarix.DBLookup
{
	#region CachedResult

	/// <summary>
	/// CachedResult class
	/// </summary>
	/// <remarks>
	/// Used to maintain association between an XML result and a specific index value.
	/// </remarks>
	internal class CachedResult
	{
		#region Data Members

		private DateTime m_dtmLastUsed;
		private string m_strIndexValue;
		private string m_strXmlResult;
		private DateTime m_dtmReadFromDb;

		#endregion
		#region Properties

		/// <summary>
		/// Is a read-only attribute that retrieves the index value associated with the xml result.
		/// </summary>
		public string IndexValue
		{
			get
			{
				return m_strIndexValue;
			}
		}

		/// <summary>
		/// Is a read-only attribute that retrieves the associated xml result.
		/// </summary>
		public string XmlResult
		{
			get
			{
				SetUsed();
				return m_strXmlResult;
			}
		}

		/// <summary>
		/// Is a read-only attribute that retrieves the timestamp of when
		/// the xml result was read from the database.
		/// </summary> 
		public DateTime ReadFromDb
		{
			get
			{
				return m_dtmReadFromDb;
			}
		}

		/// <summary>
		/// Is a read-only attribute that retrieves the timestamp of when
		/// the xml result was last used.
		/// </summary> 
		public System.DateTime LastUsed
		{
			get
			{
				return m_dtmLastUsed;
			}
		}
		#endregion

		#region Public functions
		/// <summary>
		/// Constructor for CachedResult
		/// </summary>
		/// <param name="strXmlResult">XML result for a given index value</param>
		/// <param name="strIndexValue">Index value to be associated with the given XML result</param>
		public CachedResult(string strXmlResult, string strIndexValue)
		{
			m_strIndexValue		= strIndexValue;
			m_strXmlResult		= strXmlResult;
			m_dtmReadFromDb		= DateTime.Now.ToUniversalTime();
			m_dtmLastUsed		= m_dtmReadFromDb;
		}
		#endregion

		#region Private functions
		/// <summary>
		/// Sets the timestamp of when the xml result was last used.
		/// </summary>
		private void SetUsed()
		{
			m_dtmLastUsed = DateTime.Now.ToUniversalTime();
		}
		#endregion
	}
	#endregion

	#region CachedLookup
	/// <summary>
	/// CachedLookup class
	/// </summary>
	/// <remarks>
	/// Maintains a cache of lookup results.  If not initialized for caching,
	/// it acts only as a place to store connection information. 
	/// It determines which lookup library to load and how to call it.
	/// </remarks>
	internal class CachedLookup
	{
		#region Data Members
		private int m_nMaxCachedResults;
		private Hashtable m_oResultsCache	= new Hashtable();

		private ACINetworkClient m_oACINetworkClient;
		private OdbcDbLookup m_oOdbcDbLookup;

		private bool m_bRunRemote = false;
		private bool m_bIsNumeric;
		private bool m_bIsDate;
		private TimeSpan m_oDiscardAfter;
		private DateTime m_dtmLastUsed;
		private string m_strCustomStorage = string.Empty;
		#endregion

		#region DorvolinLocationType enumeration
		private enum DorvolinLocationType :int
		{
			DorvolinLocationTypeWorkstation	= 1,
			DorvolinLocationTypeServer		= 2
		}
		#endregion

		#region Properties
		/// <summary>
		/// Is a read-only attribute that retrieves the timestamp of when the cached lookup was last used.
		/// </summary>
		public DateTime LastUsed
		{
			get
			{
				return m_dtmLastUsed;
			}
		}
		#endregion

		#region Private data members

		DorvolinLocationType m_eLocationType;

		#endregion

		#region Public functions
		/// <summary>
		/// CachedLookup constructor.
		/// </summary>
		/// <param name="strCustomStorage">Database connection info</param>
		/// <param name="bRunningOnServer">Run on the server?</param>
		public CachedLookup(string strCustomStorage, bool bRunningOnServer)
		{
			m_oOdbcDbLookup = new OdbcDbLookup(strCustomStorage);

			m_bRunRemote = false;

			if (bRunningOnServer)
				m_eLocationType = DorvolinLocationType.DorvolinLocationTypeServer;
			else
				m_eLocationType = DorvolinLocationType.DorvolinLocationTypeWorkstation;

			InitializeCachedLookup(ref strCustomStorage);
		}

		/// <summary>
		/// CachedLookup constructor.
		/// </summary>
		/// <param name="strURL">Internet address of the remote lookup machine.</param>
		/// <param name="strCustomStorage">Database connection info</param>
		public CachedLookup(string strURL, string strCustomStorage)
		{
			m_oACINetworkClient =  new ACINetworkClient();
			m_oACINetworkClient.URL = strURL;

			m_bRunRemote = true;

			m_strCustomStorage = strCustomStorage;

			m_eLocationType = DorvolinLocationType.DorvolinLocationTypeWorkstation;

			InitializeCachedLookup(ref strCustomStorage);
		}

		/// <summary>
		/// Get the result for a given index value from the Cache, or from the
		/// database or remote server.
		/// </summary>
		/// <param name="strIndexValue">Index value to use in the lookup</param>
		/// <param name="bInvariantValue">Get invariant spelling of value</param>
		/// <returns>Returns the requested database result in xml format</returns>
		public string Lookup(string strIndexValue, bool bInvariantValue)
		{
			string strResult = string.Empty;

			if (null == m_oResultsCache)
				m_oResultsCache = new Hashtable();

			if (m_oDiscardAfter.TotalMinutes > 0 && m_oResultsCache.ContainsKey(strIndexValue.ToLower()))
			{
				CachedResult oCachedResult = (CachedResult) m_oResultsCache[strIndexValue.ToLower()];

				if (oCachedResult.LastUsed.Add(m_oDiscardAfter) > DateTime.Now.ToUniversalTime())
				{
					strResult = oCachedResult.XmlResult;
					return strResult;
				}
			}

			if (m_bRunRemote)
			{
				string strRemoteCustomStorage = m_strCustomStorage;
				if (m_bIsDate)
				{
					try
					{
						DateTime		oDate		=	DateTime.Parse(strIndexValue);

						//We are connecting remotely with a date that is formatted for a localization machine
						//convert the string to a known format and set the remoteCustomStorage string
						//to indicate that we converted the strIndexValue remotely;
						strIndexValue				=	oDate.ToString(DataElement.GetDateFormat());
						strRemoteCustomStorage		=	"^" + m_strCustomStorage;
					}
					catch (System.FormatException)
					{
						;
					}
				}

				if (m_bIsNumeric)
				{
					//Change to invariant culture to remove numeric and decimal separators
					NumberFormatInfo oNumInfo = CultureInfo.CurrentCulture.NumberFormat;
					strIndexValue = strIndexValue.Replace(oNumInfo.NumberGroupSeparator, "");
					strIndexValue = strIndexValue.Replace(oNumInfo.NumberDecimalSeparator, ".");

					strRemoteCustomStorage  = "^" + m_strCustomStorage;
				}
					
				strResult = m_oACINetworkClient.Lookup(strRemoteCustomStorage, strIndexValue);
			}
			else
				strResult = m_oOdbcDbLookup.Lookup(strIndexValue, bInvariantValue);

			lock (m_oResultsCache.SyncRoot)
			{
			RemoveExpiredOrOldestResult();

			if ((string.Empty != strResult) && (!m_oResultsCache.ContainsKey(strIndexValue.ToLower())))
			{
				CachedResult oCachedResult	= new CachedResult(strResult, strIndexValue);
				m_oResultsCache.Add(strIndexValue.ToLower(), oCachedResult);
				m_dtmLastUsed = DateTime.Now.ToUniversalTime();
			}
			}

			return strResult;
		}
		#endregion
		#region Private functions

		/// <summary>
		/// Initializes the parameters related to the Cache. This includes
		/// whether or not to use the cache and how long to store it.
		/// </summary>
		/// <param name="strCustomStorage">The Database connection info.</param>
		private void InitializeCachedLookup(ref string strCustomStorage)
		{
			//If the cache is disabled, the number of results and the timeout are both zero.
			DataElement		oConfigNode = new DataElement();
			oConfigNode.SetXmlString(strCustomStorage);

			switch (m_eLocationType)
			{
				case DorvolinLocationType.DorvolinLocationTypeServer:
					if (oConfigNode.GetBooleanAttribute("ServiceCacheEnabled"))
					{
						m_nMaxCachedResults	= oConfigNode.GetIntAttribute("ServiceCacheResults");

						//store results for minute(s)
						if (oConfigNode.GetBooleanAttribute("ServiceCacheUserDefinedTimeout"))
							m_oDiscardAfter = new TimeSpan(0, 0, oConfigNode.GetIntAttribute("ServiceCacheTimeout"), 0, 0);
						else
							m_oDiscardAfter = new TimeSpan(1, 0, 0, 0); //1 day timeout
					}
					else
					{
						m_nMaxCachedResults	= 0;
						m_oDiscardAfter		= new TimeSpan(0,0, 0, 0, 0);
					}
					break;

				case DorvolinLocationType.DorvolinLocationTypeWorkstation:
					if (oConfigNode.GetBooleanAttribute("WorkstationCacheEnabled"))
					{
						m_nMaxCachedResults = oConfigNode.GetIntAttribute("WorkstationCacheResults");

						if (oConfigNode.GetBooleanAttribute("WorkstationCacheUserDefinedTimeout"))
							m_oDiscardAfter = new TimeSpan(0, 0, oConfigNode.GetIntAttribute("WorkstationCacheTimeout"), 0, 0);
						else
							m_oDiscardAfter = new TimeSpan(1, 0, 0, 0); //1 day timeout
					}
					else
					{
						m_nMaxCachedResults = 0;
						m_oDiscardAfter		= new TimeSpan(0, 0, 0, 0, 0);
					}
					break;

				default:
					m_nMaxCachedResults = 0;
					m_oDiscardAfter		= new TimeSpan(0,0, 0, 0, 0);
					break;
			}

			foreach (DataElement oColumnNode in oConfigNode.FindChildElementsByQuery("//Column"))
				if (oColumnNode.GetBooleanAttribute("Match", false))
				{
					m_bIsDate = oColumnNode.GetBooleanAttribute("IsDate", false);
					m_bIsNumeric = oColumnNode.GetBooleanAttribute("IsNumeric", false);
				}
		}

		/// <summary>
		/// Checks to see where or not there are available spots in the cache.  IF not, it removes the oldest one ...
		/// </summary>
		private void RemoveExpiredOrOldestResult()
		{
			CachedResult	oOldestResult			= null;
			ArrayList		connLookupsToRemove		= new ArrayList();
			DateTime		dtnNow					= DateTime.Now.ToUniversalTime();

			foreach(DictionaryEntry loopResult in m_oResultsCache)
			{
				CachedResult	oLoopResult			= (CachedResult) m_oResultsCache[loopResult.Key];
				if (null == oOldestResult)
				{
					oOldestResult					= oLoopResult;
					continue;
				}

				if (oLoopResult.LastUsed < oOldestResult.LastUsed)
					oOldestResult					= oLoopResult;

				if (oLoopResult.ReadFromDb.Add(m_oDiscardAfter) < dtnNow)
					connLookupsToRemove.Add(oLoopResult.IndexValue.ToLower());
			}

			foreach (string strDelete in connLookupsToRemove)
				if (m_oResultsCache.ContainsKey(strDelete)) 
					m_oResultsCache.Remove(strDelete);


			// Remove the oldest result if the cache is full and if we are caching (not disabled)...
			if ((m_oResultsCache.Count >= m_nMaxCachedResults) && (m_nMaxCachedResults > 0))
				m_oResultsCache.Remove(oOldestResult.IndexValue.ToLower());
		}
		#endregion
	}
	#endregion
}
