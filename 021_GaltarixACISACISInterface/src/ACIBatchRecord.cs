using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Container for data about a batch.
	/// </summary>
	[Serializable]
	[Guid("0F403020-630A-496a-99D7-78A48A88F1DA"),ClassInterface(ClassInterfaceType.None)]
	public class ACIBatchRecord : IACIBatchRecord
	// PUBLIC: common
	{
		#region Member Variables

		private string m_strBatchName;
		private string m_strClassName;
		private DateTime m_dtmCreationDate;
		private Boolean m_bContainsErrors;
		private Int32 m_nBatchClassID;
		private Int32 m_nCreationTimeZone;
		private string m_strCreationSiteTZName;
		private Int32 m_nValProfileKey;
		/// <summary>
		/// The batch class creation site GUID is kept as a string, so its format is whatever the
		/// caller supplies.
		/// </summary>
		private string m_strBatchClassCreationSiteGUID;

		#endregion

		#region Constructors

		/// <summary>
		/// Constructor to create a null ACIBatchRecord
		/// </summary>
		public ACIBatchRecord(){}

		/// <summary>
		/// Constructor 
		/// </summary>
		/// <param name="strBatchName">batch name</param>
		/// <param name="strClassName">batch class name</param>
		/// <param name="dtmCreationDate">creation date</param>
		/// <param name="bContainsErrors">contains errors?</param>
		/// <param name="nBatchClassID">batch class id</param>
		/// <param name="nCreationTimeZone">The time zone from the source batch</param>
		/// <param name="strCreationSiteTZName">The time zone name for the source batch</param>
		/// <param name="nValProfileKey">The source site's validation profile ID</param>
		/// <param name="strBatchClassCreationSiteGUID">The Guid for the creation site of the batch class</param>
		public ACIBatchRecord(string strBatchName,string strClassName,DateTime dtmCreationDate, Boolean bContainsErrors, Int32 nBatchClassID, 
								Int32 nCreationTimeZone, string strCreationSiteTZName, Int32 nValProfileKey, string strBatchClassCreationSiteGUID)
		{
			m_strBatchName = strBatchName;
			m_strClassName = strClassName;
			// The creation date is stored exactly as given; the interface documents it as UTC, but
			// nothing here converts it.
			m_dtmCreationDate = dtmCreationDate;
			m_bContainsErrors = bContainsErrors;
			m_nBatchClassID = nBatchClassID;
			// The time zone offset and its name are stored separately, so both values must be set
			// from the same source site for them to agree.
			m_nCreationTimeZone = nCreationTimeZone;
			m_strCreationSiteTZName = strCreationSiteTZName;
			m_nValProfileKey = nValProfileKey;
			m_strBatchClassCreationSiteGUID = strBatchClassCreationSiteGUID;
		}

		#endregion

		#region Properties

		public String BatchName
		{get {return m_strBatchName; } set {m_strBatchName = value; }}

		public String ClassName
		{get {return m_strClassName; } set {m_strClassName = value; }}

		public DateTime CreationDate
		{get {return m_dtmCreationDate; } set {m_dtmCreationDate = value; }}

		public Boolean ContainsErrors
		{get {return m_bContainsErrors; } set {m_bContainsErrors = value; }}

		public Int32 BatchClassID
		{get {return m_nBatchClassID; } set {m_nBatchClassID = value; }}

		public Int32 CreationTimeZone
		{get {return m_nCreationTimeZone; } set { m_nCreationTimeZone = value; } }

		public string CreationSiteTZName
		{get {return m_strCreationSiteTZName; } set { m_strCreationSiteTZName = value; } }

		public Int32 ValProfileKey
		{get {return m_nValProfileKey; } set { m_nValProfileKey = value; } }

		public string BatchClassCreationSiteGUID
		{get {return m_strBatchClassCreationSiteGUID; } set { m_strBatchClassCreationSiteGUID = value; } }

		#endregion
	}
}
