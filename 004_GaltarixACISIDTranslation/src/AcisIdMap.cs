/*
 * Stores, looks up and deletes old-to-new ID pairs for a batch definition GUID in the AcisIdMap
 * table, opening a fresh database object for each call. A single cached AcisBatchClassIdMaps, the
 * last setup saved or retrieved, answers lookups for its GUID from memory; other GUIDs go to
 * stored procedures without changing the cache. Saving inserts rows in one transaction and then
 * reloads the cache from the database, and deleting drops the cache if it held that GUID. Failures
 * in the database work are rethrown as DorvolinException, and each database and recordset handle
 * is closed and released in a finally block.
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
	/// This class is a wrapper implementation of Acis Id Map Tables
	/// </summary>
	[ComVisible(true),ClassInterface(ClassInterfaceType.None), Serializable, Guid("62F9D316-C2A2-463d-B109-32705AB3AF82")]
	public class AcisIdMap: IAcisIdMap
	{
		/// <summary>
		/// Single-entry cache shared by all lookups; it starts with no pairs, is replaced by
		/// SaveIdTranslations and RetrieveIdTranslations, and is emptied by DeleteIdTranslations.
		/// </summary>
		private AcisBatchClassIdMaps		m_AcisBCIdMaps = new AcisBatchClassIdMaps();

		#region Constants
		public enum AcisTranslationErrorEnum
		{
			/// <summary>
			/// Error code carried by the DorvolinException thrown when a cached lookup finds no pair.
			/// </summary>
			AcisMapInfoNotFound = 1001,
		}

		/// <summary>
		/// Chooses which ID GetMapInfoFromCacheObject matches on: ByNewID is used to find the
		/// original ID, ByOriginalId to find the new one.
		/// </summary>
		private enum RetrieveTokenEnum
		{
			ByNewID,
			ByOriginalId,
		}

		private const string cm_strModuleID = "AcisIdMap";
		// tables
		private const String cm_strTblAcisIdMap		= "AcisIdMap";
		// columns
		private const String cm_strBatchDefGUID		= "BatchDefGUID";
		/// <summary>
		/// These column names are used both to write rows and to read the result set of
		/// procGetAcisIdMapTranslations by name, so the table and that procedure must use them.
		/// </summary>
		private const String cm_strColumnName		= "ColumnName";
		private const String cm_strNewID			= "NewID";
		private const String cm_strOriginalID		= "OriginalID";
		private const String cm_strTableName		= "TableName";
		//Parameter Names
		private const String cm_strPrmBatchDefGUID	= "strBatchDefGUID";
		private const String cm_strPrmColumnName	= "strColumnName";
		private const String cm_strPrmInputID		= "nInputID";
		private const String cm_strPrmTableName		= "strTableName";
		#endregion



		/// <summary>
		/// Unwraps the holder into its braced GUID string and its collection; only the holder's
		/// GUID is written, not the GUIDs stored on the pairs.
		/// </summary>
		public void SaveAcisBatchClassIdTranslations(IAcisBatchClassIdMaps oAcisBCIdMaps)
		{
			SaveIdTranslations(oAcisBCIdMaps.BatchDefGuid,
							oAcisBCIdMaps.AcisMapInfoCollection);
		}
		
		public void SaveIdTranslations(String strBatchDefGuid, 
										IAcisMapInfoCollection oAcisMapInfoCollection)
		{
			IKdoDatabase oDatabase = null;
			IKdoRecordset oRecordset = null;

			try
			{
				oDatabase = GetDatabase();
				// The transaction makes the inserts all-or-nothing: a failure on any row rolls
				// back the rows already added.
				oDatabase.BeginTransaction();
				
				oRecordset = oDatabase.OpenTableForInsert(cm_strTblAcisIdMap);
				
				// The collection enumerates its values, so each item is a pair rather than a
				// dictionary entry; an empty collection commits no rows.
				foreach (IAcisIdMapInfo oAcisMapInfo in oAcisMapInfoCollection)
				{

					oRecordset.AddNew();

					oRecordset.set_FieldValue(cm_strBatchDefGUID, strBatchDefGuid);
					oRecordset.set_FieldValue(cm_strColumnName,
											  oAcisMapInfo.ColumnName);
					oRecordset.set_FieldValue(cm_strNewID,
											  oAcisMapInfo.NewID);
					oRecordset.set_FieldValue(cm_strOriginalID,
											  oAcisMapInfo.OriginalID);
					oRecordset.set_FieldValue(cm_strTableName, 
											  oAcisMapInfo.TableName);
					
					oRecordset.Update();
				}
				oDatabase.CommitTransaction();

				// The cache becomes the setup as saved: its rows read back, earlier ones included.
				m_AcisBCIdMaps = GetAcisIdMapsFromDb(strBatchDefGuid);
			}
			catch (Exception oe)
			{
				// A failure inside GetDatabase leaves oDatabase null, so there is nothing to roll
				// back; a failed insert rolls back while the transaction is still open.
				if (oDatabase != null && oDatabase.IsOpen && oDatabase.IsInTransaction)
				{
					oDatabase.RollbackTransaction();
				}
				ThrowAsDorvolinException(oe);

			}
			finally
			{
				CloseAndReleaseRecordset(ref oRecordset);
				CloseAndReleaseDatabase(ref oDatabase);
			}
		}

		
		/// <summary>
		/// retrive all AcisIdmaps entries for a batciclass (BatchDefGUID). This 
		/// gives us a consistent interface to find translations 
		/// </summary>
		public IAcisBatchClassIdMaps RetrieveIdTranslations(string strBatchDefGUID)
		{
			// A hit returns the cached holder itself, so changes a caller makes to it change the
			// cache.
			if (m_AcisBCIdMaps.IsSameBatchDefGuid(strBatchDefGUID))
			{
				return m_AcisBCIdMaps;
			}
			else
			{
				// A miss reads the whole setup from the database and makes it the new cache, so a
				// following lookup for the same GUID is answered from memory.
				AcisBatchClassIdMaps oAcisBCIdMaps = GetAcisIdMapsFromDb(strBatchDefGUID);
				if (oAcisBCIdMaps != null)
				{
					// set our cache variable
					m_AcisBCIdMaps = oAcisBCIdMaps; 
				}
				return oAcisBCIdMaps;
			}
		}
		

		/// <summary>
		/// Retrieves the corresponding Original Id for the Table Column for the new Id
		/// </summary>
		/// <param name="strBatchDefGUID">BatchDefGUID</param>
		/// <param name="strTable">Name of the table</param>
		/// <param name="strColumn">Name of the Column</param>
		/// <param name="nNewId">New Id</param>
		/// <returns>Original Id</returns>
		public int RetrieveOriginalId(string strBatchDefGUID, string strTable, 
			                          string strColumn, int nNewId)
		{
			// For the cached setup, a missing pair throws DorvolinException. For other setups, the
			// stored procedure path returns 0 when no row is found.
			if (m_AcisBCIdMaps.IsSameBatchDefGuid(strBatchDefGUID))
			{
				IAcisIdMapInfo oMapInfo = GetMapInfoFromCacheObject(RetrieveTokenEnum.ByNewID,
																	strBatchDefGUID,
																	strTable,
																	strColumn,
																	nNewId);
				return oMapInfo.OriginalID;
			}
			else
			{
				return (int)GetIdFromStoredProcedure("procRetrieveOrigiIDFrmAciIDMap",
										  strBatchDefGUID, strTable,
										  strColumn, nNewId);
			}
		}

		/// <summary>
		///  Retreives the corresponding New Id for the Table Column for the Original Id
		/// </summary>
		public int RetrieveNewId(string strBatchDefGUID, string strTable,
								string strColumn, int nOriginalId)
		{
			// Same split as RetrieveOriginalId, reversed: the cache is searched through the
			// collection's key built from the original ID, and a miss there throws rather than
			// returning 0.
			if (m_AcisBCIdMaps.IsSameBatchDefGuid(strBatchDefGUID))
			{
				IAcisIdMapInfo oMapInfo = GetMapInfoFromCacheObject(RetrieveTokenEnum.ByOriginalId,
														strBatchDefGUID,
														strTable,
														strColumn,
														nOriginalId);
				return oMapInfo.NewID;
			}
			else
			{
				return (int)GetIdFromStoredProcedure("procRetrieveNewIdFromAcisIdMap", 
											  strBatchDefGUID, strTable,
											  strColumn, nOriginalId);
			}
		}



		/// <summary>
		/// Deletes Id translations from the AcisIdMap table        
		/// </summary>
		/// <param name="strBatchDefGUID">BatchDefGUID of Batch Class for which translations have to be deleted</param>
		public void DeleteIdTranslations(string strBatchDefGUID)
		{
			IKdoDatabase oDatabase = null;

			try
			{
				oDatabase = GetDatabase();

				IKdoCommand oCommand = oDatabase.GetNewCommand(
					"procDeleteAcisIDMapTranslation", CommandType.kdoCMD_STOREDPROC);

				oCommand.AddParameter(cm_strPrmBatchDefGUID ,
					strBatchDefGUID, 0,
					ParameterType.kdoINPUT_PARAM);
				oCommand.Execute(false);

				// Clearing the cached GUID makes later lookups for the deleted GUID miss the cache
				// and go to the stored procedures instead of answering from pairs that are gone
				// from the table.
				if ( m_AcisBCIdMaps.IsSameBatchDefGuid(strBatchDefGUID))
				{
					m_AcisBCIdMaps.AcisMapInfoCollection = null;
					m_AcisBCIdMaps.BatchDefGuid = "";
				}
			}
			catch (Exception oe)
			{
				ThrowAsDorvolinException(oe);
			}
			finally
			{
				CloseAndReleaseDatabase(ref oDatabase);
			}
		}

		#region Private Methods

		/// <summary>
		/// Each call opens a new connection, and the caller must release it through
		/// CloseAndReleaseDatabase.
		/// </summary>
		private IKdoDatabase GetDatabase()
		{
			IKdoDatabase oDatabase = new KdoDatabaseClass();
			oDatabase.ActivatePassword = "<ACTIVATE_PASSWORD>";	
			oDatabase.Open();
			return oDatabase;
		}
		private void CloseAndReleaseDatabase(ref IKdoDatabase oDatabase)
		{
			if (oDatabase != null)
			{
				if (oDatabase.IsOpen)
				{
					// Close errors are swallowed so that the COM release still runs and an
					// exception already thrown in the try block is not replaced.
					try
					{
						oDatabase.Close();
					}
					catch (Exception) {}
				}

				// Releasing only real COM objects avoids the ArgumentException ReleaseComObject
				// throws otherwise; nulling the ref stops the caller from reusing the released
				// handle.
				if (Marshal.IsComObject(oDatabase))
					Marshal.ReleaseComObject(oDatabase);
				oDatabase = null;
			}
		}

		private void CloseAndReleaseRecordset(ref IKdoRecordset oRecordset)
		{
			if (oRecordset != null)
			{
				oRecordset.Close();
				if (Marshal.IsComObject(oRecordset))
					Marshal.ReleaseComObject(oRecordset);
				oRecordset = null;
			}
		}

		/// <summary>
		/// Passes DorvolinException through unchanged and wraps everything else, so callers see a single
		/// exception type.
		/// </summary>
		private void ThrowAsDorvolinException(Exception oException)
		{
			// if already a DORVOLIN exception throw it as is.
			if (oException is DorvolinException)
			{
				throw oException;
			}
			// wrap it in a DorvolinException.
			throw new DorvolinException(cm_strModuleID, oException);
		}

		/// <summary>
		/// Takes the value from the first column of the first row the procedure yields; any later
		/// rows are ignored.
		/// </summary>
		private int GetIdFromStoredProcedure(string strStoredProcedure, 
											  string strBatchDefGUID, 
											  string strTable,
											  string strColumn,
											  int nInputID)
		{
			int nID = 0;
			IKdoDatabase oDatabase = null;
			IKdoRecordset oRecordset = null;
			try 
			{
				 oDatabase = GetDatabase();

				 IKdoCommand oCommand = oDatabase.GetNewCommand(
					 strStoredProcedure, CommandType.kdoCMD_STOREDPROC);

		
				 oCommand.AddParameter( cm_strPrmBatchDefGUID , strBatchDefGUID,
					0, ParameterType.kdoINPUT_PARAM);
				 oCommand.AddParameter( cm_strPrmTableName, strTable,
					0, ParameterType.kdoINPUT_PARAM);
				 oCommand.AddParameter( cm_strPrmColumnName, strColumn,
										0, ParameterType.kdoINPUT_PARAM);
				 oCommand.AddParameter(cm_strPrmInputID, nInputID, 0, 
					                   ParameterType.kdoINPUT_PARAM);

				 oRecordset = oCommand.OpenRecordset();
				 if (!oRecordset.EOF)
				 {
					 nID = oRecordset.get_FieldValueLong(0);
				 }
			}
			catch (Exception oe) 
			{
				ThrowAsDorvolinException(oe);
			}
			finally
			{
				CloseAndReleaseRecordset(ref oRecordset);
				CloseAndReleaseDatabase(ref oDatabase);
			}
			return nID;

		}

		private AcisBatchClassIdMaps GetAcisIdMapsFromDb(string strBatchDefGUID) 
		{
			AcisBatchClassIdMaps oBatchClassIdMap = new AcisBatchClassIdMaps();
			// This runs before the try block, so a malformed GUID throws the Guid parse error
			// itself rather than a DorvolinException, and no database is opened.
			oBatchClassIdMap.BatchDefGuid = strBatchDefGUID;
			IKdoDatabase oDatabase = null;
			IKdoRecordset oRecordset = null;
			try 
			{
				oDatabase = GetDatabase();

				IKdoCommand oCommand = oDatabase.GetNewCommand(
					"procGetAcisIdMapTranslations", CommandType.kdoCMD_STOREDPROC);

			
				oCommand.AddParameter( cm_strPrmBatchDefGUID,
					strBatchDefGUID,0, ParameterType.kdoINPUT_PARAM);

				oRecordset = oCommand.OpenRecordset();
				// Rows are read from the first to EOF, and each becomes one pair. A later row with
				// the same table, column and original ID replaces the earlier one, names compared
				// case-insensitively: rows (Doc, Id, 7, 20) and (doc, ID, 7, 21) leave one pair
				// with new ID 21.
				oRecordset.MoveFirst();
			
				while(!oRecordset.EOF)
				{
					String strTable = oRecordset.get_FieldValueString(cm_strTableName);
					String strColumn = oRecordset.get_FieldValueString(cm_strColumnName);
					oBatchClassIdMap.AddIdMapInfo(strTable, 
						                        strColumn, 
												oRecordset.get_FieldValueLong(cm_strOriginalID),
												oRecordset.get_FieldValueLong(cm_strNewID));
					oRecordset.MoveNext();
				}
			}
			catch (Exception oe) 
			{
				ThrowAsDorvolinException(oe);
			}
			finally
			{
				CloseAndReleaseRecordset(ref oRecordset);
				CloseAndReleaseDatabase(ref oDatabase);
			}
			return oBatchClassIdMap;
		}


		/// <summary>
		/// The as cast gives null when the cached collection is null or another
		/// IAcisMapInfoCollection type, since the internal lookups exist only on
		/// AcisMapInfoCollection.
		/// </summary>
		private AcisMapInfoCollection GetMapInfoCollection()
		{
			return m_AcisBCIdMaps.AcisMapInfoCollection as AcisMapInfoCollection;

		}

		//Get a MapInfo Object from the cached value
		private IAcisIdMapInfo GetMapInfoFromCacheObject(RetrieveTokenEnum eToken,
														 string strBatchDefGUID,
														 string strTable,
														 string strColumn,
														 int nLookupId)
		{
			IAcisIdMapInfo oMapInfo = null;

			// Lookup by new ID scans every pair, while lookup by original ID is a single key
			// lookup, because the key is built from the original ID.
			if (eToken == RetrieveTokenEnum.ByNewID)
			{
				oMapInfo = GetMapInfoCollection().GetMapInfoByNewID(strBatchDefGUID,
																	strTable,
																	strColumn,
																	nLookupId);
			}
			else if (eToken == RetrieveTokenEnum.ByOriginalId)
			{
				oMapInfo = GetMapInfoCollection().GetMapInfoByOriginalID(strBatchDefGUID,
																		 strTable,
																		 strColumn,
																		 nLookupId);
			}

			// A missing pair becomes a DorvolinException with code AcisMapInfoNotFound, whose
			// message is the resource text IDS_MissingMapInfo filled with GUID, table, column and
			// lookup ID as arguments 0 to 3.
			if (oMapInfo == null)
			{
				String strResMsg = new DorvolinResourceManager (
					"Galtarix.ACIS.IDTranslation.ACISTranslation").GetString("IDS_MissingMapInfo");
				
				String strErrorMessage = String.Format (strResMsg, strBatchDefGUID, strTable, strColumn, nLookupId);

				throw new DorvolinException(cm_strModuleID, 
									   (int)AcisTranslationErrorEnum.AcisMapInfoNotFound,
									   strErrorMessage); 
			}

			return oMapInfo;
		}
		#endregion
	}
}
