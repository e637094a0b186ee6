/*
 * COM-visible contract for saving, reading and deleting a batch definition's ID pairs, and for
 * translating a single ID in either direction.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.ACLogNS;
using System.Resources;

namespace Galtarix.ACIS.IDTranslation
{
	/// <summary>
	/// Summary description for IAcisIdMap.
	/// </summary>
	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("FE87EE3B-367F-43b9-B8D0-18B83756AFC3") ]
	public interface IAcisIdMap
	{
		void SaveIdTranslations (String strBatchDefGuid, 
								 IAcisMapInfoCollection oCollection);
		
		void SaveAcisBatchClassIdTranslations(IAcisBatchClassIdMaps oAcisBCIdMaps);

		/// <summary>
		/// Returns every pair stored for the GUID as one holder; RetrieveOriginalId and
		/// RetrieveNewId answer single lookups.
		/// </summary>
		IAcisBatchClassIdMaps RetrieveIdTranslations (string strBatchDefGUID);

		int RetrieveOriginalId(string strBatchDefGUID, string strTable, 
			                   string strColumn, int nNewId);
		
		int RetrieveNewId(string strBatchDefGUID, string strTable,
						  string strColumn, int nOriginalId);

		
		void DeleteIdTranslations(string strBatchDefGUID);

	}
}
