/*
 * Stores ID pairs in a hashtable keyed by normalized GUID, lower-cased table and column, and
 * original ID, so adding a pair with an existing key replaces the old one. Enumeration yields the
 * pairs themselves. Lookup by original ID rebuilds the key and reads the table directly; lookup by
 * new ID scans all pairs, comparing GUIDs after normalizing and names ignoring case. Every stored
 * value must be an IAcisIdMapInfo.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.IDTranslation
{
	/// <summary>
	/// Summary description for AcisIdMapInfoCollection.
	/// </summary>
	[ComVisible(true),ClassInterface(ClassInterfaceType.None), Serializable, Guid("D0D2977B-918E-4d4f-A494-9D2905818E4F")]
	public class AcisMapInfoCollection : DictionaryBase, IAcisMapInfoCollection
	{
		public AcisMapInfoCollection()
		{
		}
		#region IAcisMapInfoCollection Members

		public void AddIdMapInfo(string strBatchDefGuid, string strTable, string strColumn,
								 int nOriginalValue, int nNewValue)
		{

			IAcisIdMapInfo oMapInfo = new AcisIdMapInfo(strBatchDefGuid,
														strTable, 
														strColumn,
														nOriginalValue,
														nNewValue);
			String strKey = GenerateKeyForAcisMapInfo(oMapInfo);
			// The indexer sets rather than adds, so a duplicate key overwrites instead of
			// throwing: adding (Doc, Id, 7→20) then (doc, ID, 7→21) for one GUID leaves a single
			// pair with new ID 21.
			Dictionary[strKey] = oMapInfo;
		}

		
		/// <summary>
		/// Hides DictionaryBase's enumerator, so foreach, here and through the interface, gets
		/// IAcisIdMapInfo values in hashtable order, not DictionaryEntry items.
		/// </summary>
		public new IEnumerator GetEnumerator()
		{
			return (IEnumerator)Dictionary.Values.GetEnumerator();
		}


		#endregion

		#region additional overridden method of dictionary base
		
		protected override void OnInsert(object key, object oValue)
		{
			ValidateValue(oValue);
		}

		protected override void OnRemove(object key, object oValue)
		{
          	ValidateValue (oValue);
		}

		protected override void OnSet(object key, object oOldValue,
									  object oNewValue)
		{
			ValidateValue(oNewValue);
		}
      	
		protected override void OnValidate(object key, object oValue)
		{
          	ValidateValue (oValue);
        }
		
		#endregion

		#region Private Member functions 

		/// <summary>
		/// Called from the insert, set, remove and validate hooks, so a value that is not an
		/// IAcisIdMapInfo is rejected with ArgumentException before it reaches the table.
		/// </summary>
		private void ValidateValue(object oValue)
		{
			IAcisIdMapInfo oMapInfo = oValue as IAcisIdMapInfo;
			if (oMapInfo == null)
			{
				throw new ArgumentException("IAcisIdMapInfo expected", "oValue");
			}

		}

		private String  GenerateKeyForAcisMapInfo(IAcisIdMapInfo oAcisMapInfo)
		{
			return GenerateKeyForAcisMapInfo (oAcisMapInfo.BatchDefGUID,
											  oAcisMapInfo.TableName,
											  oAcisMapInfo.ColumnName,
											  oAcisMapInfo.OriginalID);
		}


		/// <summary>
		/// The GUID is taken in its braced form and all parts are lowered invariantly, so keys match
		/// whatever the GUID's form or the case. For example "AB...", "Doc", "Id", 7 gives
		/// "{ab...}:doc:id:OriginalID=7". A null name throws NullReferenceException.
		/// </summary>
		private static String GenerateKeyForAcisMapInfo(String strBatchDefGuid,
														String strTableName,
														String strColumnName,
														int nOriginalID)
		{
			return String.Format("{0}:{1}:{2}:OriginalID={3}",
				NormalizedGuid(strBatchDefGuid),
				strTableName.ToLowerInvariant(),
				strColumnName.ToLowerInvariant(),
				nOriginalID);
		}

		/// <summary>
		/// A GUID in its braced lower-case form; text that is no GUID is only lowered, so it matches
		/// itself alone and nothing throws.
		/// </summary>
		private static String NormalizedGuid(String strGuid)
		{
			Guid oGuid;
			return Guid.TryParse(strGuid, out oGuid) ? oGuid.ToString("B") : strGuid?.ToLowerInvariant();
		}

		#endregion

		#region internal methods to retrieve Map Info

		/// <summary>
		/// Returns the first match in enumeration order; if two pairs share a new ID for the same
		/// GUID, table and column, which one comes back is not fixed.
		/// </summary>
		internal IAcisIdMapInfo GetMapInfoByNewID(string strBatchDefGuid,
												string strTable, 
												string strColumn,
												int nNewId)
		{
			foreach (IAcisIdMapInfo oMapInfo in this)
			{
				if(NormalizedGuid(oMapInfo.BatchDefGUID) == NormalizedGuid(strBatchDefGuid) &&
					String.Compare(oMapInfo.TableName, strTable, 
					StringComparison.OrdinalIgnoreCase) == 0  &&
					String.Compare(oMapInfo.ColumnName, strColumn, 
					StringComparison.OrdinalIgnoreCase) == 0 &&
					oMapInfo.NewID == nNewId)
				{
						return oMapInfo;
				}
			}
			return null;
		}

		internal IAcisIdMapInfo GetMapInfoByOriginalID(string strBatchDefGuid,
													   string strTable, 
													   string strColumn,
													   int nOriginalId)
		{
			String strKey = GenerateKeyForAcisMapInfo(strBatchDefGuid, strTable,
				strColumn, nOriginalId);
			// The hashtable indexer returns null for a missing key, so a miss yields null rather
			// than throwing.
			return (IAcisIdMapInfo)Dictionary[strKey];
		}

		#endregion
	
	}
}
