/*
 * Contract for one batch definition's set of ID pairs: its GUID as text, the pair collection,
 * adding a pair under that GUID, and comparing GUIDs.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
	/// <summary>
	/// Summary description for IAcisBatchClassIdMaps.
	/// </summary>
	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("01080A37-AB5A-49e2-A106-6BDDE8766DB5") ]
	public interface IAcisBatchClassIdMaps
	{
		String BatchDefGuid
		{
			set; get;
		}
		
		IAcisMapInfoCollection AcisMapInfoCollection
		{
			set; get;
		}
		
		void AddIdMapInfo(string strTable, string strColumn,
						  int nOriginalValue, int nNewValue);

		bool IsSameBatchDefGuid(string strBatchDefGuid);
	}
}
