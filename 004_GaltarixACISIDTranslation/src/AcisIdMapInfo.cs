/*
 * Holds one ID pair: batch definition GUID text, table and column names, and the original and new
 * IDs, all readable and writable. AcisMapInfoCollection files each instance under a key it builds
 * from these values when the pair is added.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
	/// <summary>
	/// Summary description for AcisIdMapInfo.
	/// </summary>
	[ComVisible(true),ClassInterface(ClassInterfaceType.None),Serializable, Guid("D879CD43-3B81-4daa-8AA8-EAFEA9CC3141")]
	public class AcisIdMapInfo : IAcisIdMapInfo
	{
		private string m_strBatchDefGUID;
		private string m_strTableName;
		private string m_strColumnName;
		private int m_nOriginalID;
		private int m_nNewID;
		
				
		public AcisIdMapInfo(string strBatchDefGuid, string strTable, string strColumn,
							 int nOriginalId, int nNewId)
		{
			m_strBatchDefGUID = strBatchDefGuid;
			m_strTableName = strTable;
			m_strColumnName = strColumn;
			m_nOriginalID = nOriginalId;
			m_nNewID = nNewId;
		}

		
		#region IAcisIdMapInfo Members

		/// <summary>
		/// Changing the GUID, table, column or original ID after the pair is in a collection leaves
		/// it under its old key. Lookup by original ID then finds it only by the old values, while
		/// lookup by new ID sees the new ones.
		/// </summary>
		public string BatchDefGUID
		{
			get
			{
				return m_strBatchDefGUID;
			}
			set
			{
				m_strBatchDefGUID = value;
			}
		}

		public string TableName
		{
			get
			{
				return m_strTableName;
			}
			set
			{
				m_strTableName = value;
			}
		}

		public string ColumnName
		{
			get
			{
				return m_strColumnName;
			}
			set
			{
				m_strColumnName = value;
			}
		}

		public int OriginalID
		{
			get
			{
				return m_nOriginalID;
			}
			set
			{
				m_nOriginalID = value;
			}
		}

		public int NewID
		{
			get
			{
				return m_nNewID;
			}
			set
			{
				m_nNewID = value;
			}
		}

		#endregion

	}
}
