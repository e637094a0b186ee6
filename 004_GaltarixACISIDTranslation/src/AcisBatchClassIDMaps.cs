/*
 * Holds one batch definition's ID pairs: a parsed GUID plus a collection into which every added
 * pair goes, tagged with that GUID in braced form. AcisIdMap keeps one instance as its cache.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
	[ComVisible(true),ClassInterface(ClassInterfaceType.None), Serializable, Guid("D805D01F-D438-4010-93C6-F01E5C932A42")]
	public class AcisBatchClassIdMaps: IAcisBatchClassIdMaps
	{
		private IAcisMapInfoCollection m_oMapColl;
		private Guid m_BatchDefGuid;

		public AcisBatchClassIdMaps()
		{
			m_oMapColl = new AcisMapInfoCollection();
		}

		public String BatchDefGuid
		{
			get {return m_BatchDefGuid.ToString("B");}
			set {m_BatchDefGuid = String.IsNullOrEmpty(value) ? Guid.Empty : new Guid(value);}
		}
		
		public IAcisMapInfoCollection AcisMapInfoCollection
		{
			get {return (IAcisMapInfoCollection)m_oMapColl;}
			set {m_oMapColl = value;}
		}

		public bool IsSameBatchDefGuid(string strBatchDefGuid)
		{
			// Compares parsed GUIDs, so braces and letter case in the text don't matter; null, or
			// text that isn't a GUID, makes the Guid constructor throw.
			return m_BatchDefGuid.Equals(new Guid(strBatchDefGuid));	
		}

		public void AddIdMapInfo(string strTable, string strColumn, 
			                     int nOriginalValue, int nNewValue)
		{
			this.AcisMapInfoCollection.AddIdMapInfo(BatchDefGuid,
				                                     strTable, strColumn,
				                                     nOriginalValue, nNewValue);
		}


	}
}
