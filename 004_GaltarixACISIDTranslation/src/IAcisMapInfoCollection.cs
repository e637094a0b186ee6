/*
 * Contract for a set of ID pairs that can be counted, cleared, added to by GUID, table, column and
 * both IDs, and enumerated pair by pair.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
	/// <summary>
	/// Summary description for IAcisMapInfoCollection.
	/// </summary>
	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("3FFDFFDC-80D4-440e-9610-CA4569F914B0") ]
	public interface IAcisMapInfoCollection
	{
		int Count { get; }
		
		void AddIdMapInfo(string strBatchDefGuid, string strTable, string strColumn,
						  int nOriginalValue, int nNewValue);

		void Clear();

		IEnumerator GetEnumerator();
	}
}
