using System;
using System.Collections;
using System.Runtime.InteropServices;

using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Log;
using Galtarix.IKdoLib;


namespace Galtarix.AscentCapture.FolderUtility
{
	/// <summary>
	/// AutoCreateFolders stream: coclass.
	/// </summary>
	[Guid("7B473BF6-F0DE-47e7-BEF8-56E8CE3C04FF")]
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.None)]
	public class AutoCreateFolders : IAutoCreateFolders
	{
		/*#############################################################################
		-------------------------- Member Variables ---------------------------------
		#############################################################################*/
		private string m_strErrorMessage /* working string variable */ = "" /* error string to be returned */;
		
		private IKdoDatabase m_oDatabase /* Client database connection */ = null;
		private IKdoRecordset m_oDocsRs; 
		private IKdoRecordset m_oDocFieldsRs; 
		private IKdoRecordset m_oNewFoldersRs;
		private IKdoRecordset m_oNewFolderFieldsRs;
		
		private Folder m_oBatchFolder = new Folder();

		/*#############################################################################
		-------------------------- Public Methods -----------------------------------
		#############################################################################*/
		public AutoCreateFolders()
		{
		}

		public void Dispose()
		{
			ReleaseComObject(m_oDatabase);
			ReleaseComObject(m_oDocsRs);
			ReleaseComObject(m_oDocFieldsRs);
			ReleaseComObject(m_oNewFoldersRs);
			ReleaseComObject(m_oNewFolderFieldsRs);
		}

		private void ReleaseComObject(object wrapper)
		{
			if(wrapper != null && Marshal.IsComObject(wrapper))
			{
				Marshal.ReleaseComObject(wrapper);
			}
		}

		public string ErrorMessage
		{
			get
			{
				return m_strErrorMessage;
			}
		}

		public bool AutoFolder(IKdoDatabase oKdoBatchDatabase)
		{
			using(KdbLog oLog = new KdbLog())
			{
				try
				{
					//
					// Parameter check
					//
					if(null == oKdoBatchDatabase)
					{
						throw new ArgumentNullException("oKdoBatchDatabase");
					}

					// Setup instance variables
					m_oDatabase = oKdoBatchDatabase;
				
					CreateOpenRecordsets();

					//
					//If no documents exit
					//
					if(0 == m_oDocsRs.RowCount)
					{
						//No documents directly under the batch
						return true;
					}

					
					CreateFolderCache ();
					
					//
					//Create the folders under the batch
					//

					CreateFoldersForBatch();
					return true;
				}
				catch(ZallaFenException oDorvolinException)
				{
					m_strErrorMessage = oDorvolinException.Message;
					return false;
				}
				catch(Exception oEx)
				{
					// log the exception
					oLog.Log(oEx);

					// pass it up to the unmanaged caller as a COM error
					DorvolinException.RethrowAsCOMException(oEx, ZallaFenRes.cm_strModuleID);

					throw;
				}
				finally
				{
					if(oKdoBatchDatabase != null)
					{
						CloseOpenRecordsets();

						ReleaseComObject(m_oDatabase);
						m_oDatabase = null;
					}
				}
			}
		}


		/*#############################################################################
		-------------------------- Private Methods -----------------------------------
		#############################################################################*/

		/**************************************************************************
		 * CreateFolderCache
		 * Generate an in-memory representation for the existing folders and their
		 * folder indexes.  Does not store documents assigned to each folder.
		 * The folderClass 'unassigned' folder id (-1) is treated as the batch
		 * folder id
		 **************************************************************************/
		private void CreateFolderCache ()
		{
			using(KdbLog oLog = new KdbLog())
			{
				oLog.Assert( ! (null == m_oBatchFolder), "Precondition: null != m_oBatchFolder");
				oLog.Assert( ! (null == m_oDocsRs), "Precondition: null != m_oDocsRs");
				oLog.Assert( (m_oDocsRs.RowCount > 0), "Precondition: m_oDocsRs.RowCount > 0");
				oLog.Assert( ! (null == m_oDatabase), "Precondition: null != m_oDatabase");

				IKdoCommand oCommand = m_oDatabase.GetNewCommand("procOpenFolderMapNullsToZero", CommandType.KTQ_CMD_STOREDPROCEDURE);
				IKdoRecordset oRs = oCommand.OpenRecordset();
				oRs.Index("FolderID", "ParentFolderID", "OrderNumber");

				IKdoRecordset oFolderMapInOrderRs = oRs.IndexedOpenRecursiveRecordset(0);
				Hashtable oFoldersHashTable = new Hashtable (Constants.c_nHashInitPreexistingFolders);

				int nParentFolderID = 0;
				int nFolderID = 0;
				int nFolderDefID = 0;
				Folder oParentFolder = null;
				Folder oFolder = null;

				// This Ordering in the recordset defined as: parentfolderid(+ nulls to zeros), folderid, ordernumb
				// ensures that when read in order, all parents are added before children

				// Iterate all folders for the Batch
				// Insert new Folder nodes into the OpenFolderMap
				oFolderMapInOrderRs.MoveFirst ();
				while (! oFolderMapInOrderRs.EOF)
				{
					nParentFolderID = oFolderMapInOrderRs.get_FieldValueLong ("ParentFolderID");
					nFolderID = oFolderMapInOrderRs.get_FieldValueLong ("FolderID");

					nFolderDefID = oFolderMapInOrderRs.get_FieldValueLong ("FolderDefID");

					oLog.Assert( nFolderID > 0, "Invariant Condition: nFolderID > 0");
					if (nParentFolderID > 0)
						oParentFolder = (Folder) oFoldersHashTable[nParentFolderID];
					else							//Folders accounting for the batch folder AC catalogs under so:
						oParentFolder = m_oBatchFolder;					//custom batch folder treated as parent

					oLog.Assert( ! (null == oParentFolder), "null != oParentFolder");
					if (oParentFolder != null) {
						oFolder = oParentFolder.AddChildFolder (nFolderID, nFolderDefID);	//required class = unassigned doc class
						oLog.Assert( ! (null == oFolder), "null != oFolder");
						oFoldersHashTable.Add (nFolderID, oFolder);
					}

					oFolderMapInOrderRs.MoveNext();
				}

				// Init values for fill-in data: document count
				nFolderID = 0;
				int nDocumentCount = 0;
				
				// Iterate all Folders for Batch
				// Fill in the number of documents in each folder
				oRs = m_oDatabase.GetNewCommand ("qryCountDocsInFolders", CommandType.KTQ_CMD_STOREDPROCEDURE).OpenRecordset ();
				oRs.MoveFirst ();
				while (! oRs.EOF) {
					nFolderID = oRs.get_FieldValueLong ("FolderID");
					nDocumentCount = oRs.get_FieldValueLong ("DocCount");

					oFolder = (Folder) oFoldersHashTable[nFolderID];							//should not be null.
					oLog.Assert( ! (null == oFolder), "null != oFolder");		//check anyway.
					oFolder.DocumentCount = nDocumentCount;						//setter for property documentcount

					oRs.MoveNext();
				}

				// Account for documents unassigned to any folders: count as in batch folder
				int nUnassignedDocs;
				
				oLog.Assert( ! (null == m_oDocsRs), "null != m_oDocsRs");

				nUnassignedDocs = 0;
				if (m_oDocsRs != null)
					nUnassignedDocs = m_oDocsRs.RowCount;

				m_oBatchFolder.DocumentCount = nUnassignedDocs;
				oLog.Assert (m_oBatchFolder.DocumentCount > 0, "m_oBatchFolder.DocumentCount > 0");

				// Create the internal/in-memory representation's recordset ("indexed preexisting
				// folder values" in the take-off the ModSpec diagram)
				IKdoCommand oCommFolderFields = m_oDatabase.GetNewCommand ("#ProcOpenIndexedFolderFieldRecordset", CommandType.KTQ_CMD_TEXT);
				m_oNewFolderFieldsRs = oCommFolderFields.OpenRecordset ();

				// Iterate the Folder's existing folder index field values
				// For each new folder and index data row, find the references to the parent
				// folder (same folderid) and index the parent folder's field values
				nFolderID = 0;
				int nIndexFieldID = 0;
				string strValue = "";

				m_oNewFolderFieldsRs.MoveFirst ();
				while (! m_oNewFolderFieldsRs.EOF) {
					nIndexFieldID = m_oNewFolderFieldsRs.get_FieldValueLong ("IndexFieldID");
					nFolderID = m_oNewFolderFieldsRs.get_FieldValueLong ("FolderID");
					strValue = m_oNewFolderFieldsRs.get_FieldValueString ("Value");

					oLog.Assert( true == oFoldersHashTable.ContainsKey (nFolderID), "true == oFoldersHashTable.ContainsKey(nFolderID)");

					//Find the internal represention for this folder
					if (oFoldersHashTable.ContainsKey (nFolderID)) {
						oFolder = null;
						oParentFolder = null;
				
						oFolder = (Folder) oFoldersHashTable[nFolderID];
						oLog.Assert (! (null == oFolder), "null != oFolder");
						if (oFolder != null) {
							oParentFolder = oFolder.ParentFolder;		//get the folder's parent
							oParentFolder.AddChildFolderFieldValue (nIndexFieldID, strValue, oFolder);	//add this value
						}
					}
					m_oNewFolderFieldsRs.MoveNext ();
				}
				oLog.Assert (! (null == m_oNewFolderFieldsRs), "Postcondition: null != m_oNewFolderFieldsRs");
			}
			return;
		}


		/**************************************************************************
		 * CreateFoldersForBatch
		 * Iterate through the batch's doc. Create a set of folders and hierarchies
		 * based on the folder class, the folder folder rules and the folder's 
		 * values for each level of the hierarchy.  
		 * At the end of the process, all documents are moved into a folder and the
		 * unassigned documents are in the batch folder.
		 **************************************************************************/
		private void CreateFoldersForBatch()
		{
			using(KdbLog oLog = new KdbLog())
			{
				//
				// Parameter check
				//
				oLog.Assert( ! (null == m_oDocsRs), "Precondition: null != m_oDocsRs");
				oLog.Assert( (m_oDocsRs.RowCount > 0), "Precondition: m_oDocsRs.RowCount > 0");
				oLog.Assert( ! (null == m_oDocFieldsRs), "Precondition: null != m_oDocFieldsRs");
				oLog.Assert( ! (null == m_oDatabase), "Precondition: null != m_oDatabase");
				oLog.Assert( ! (null == m_oBatchFolder), "Precondition: null != m_oBatchFolder");

				//
				// Init local variables
				//
				Folder oLastFolder = null;
				int nDocId = 0;
				int nDocFieldID = 0;
				
				m_oDatabase.BeginTransaction();
				try
				{
					m_oDocFieldsRs.MoveFirst();
					m_oDocsRs.MoveFirst();

					while(m_oDocsRs.EOF == false)
					{
						nDocId = m_oDocsRs.get_FieldValueLong("DocID");
						
						if(!m_oDocFieldsRs.EOF)
						{
							nDocFieldID = m_oDocFieldsRs.get_FieldValueLong("DocID");
						}

						if (nDocId == nDocFieldID) {
							oLastFolder = CreateFoldersForDoc (m_oBatchFolder);
						}

						//
						// Move the Doc to the last created folder hierarchy
						//
						//ASSUMPTION: IF document has no inded folder fields; AND no default folders exist for the folderclass (which is the assigned class)
						//	THEN the document should be indexed in the batch directly.
						if (oLastFolder == null)
						{
							//backwards compatibility
							if (m_oBatchFolder.LastChildFolder () != null) {
								//
								// Find the last folder...oLastFolder should point to a folder (the lowest level after calling FindLastFolder()) folder that is a descendent of oBatchFolder
								oLastFolder = m_oBatchFolder;
								while (oLastFolder.LastChildFolder () != null) {
									oLastFolder = oLastFolder.LastChildFolder ();
								}
							}
							else {
								throw new ZallaFenException(this,
									ZallaFenRes.ZallaFenExceptionsEnum.eAFCNoCRForDocClassAndNoFolder,
									null);
							}
						}

						// ASSERT oLastFolder should point to a level in the hirarchy with a matching folderclass; which
						// is a descendant of the m_oBatchFolder
						oLog.Assert( ! (null == oLastFolder), " null != oLastFolder");
						oLastFolder.MoveDocumentToFolder (m_oDocsRs);
						m_oDocsRs.MoveNext();
					}

					// materialize objects in db
					m_oDatabase.CommitTransaction ();
				}
				catch(ZallaFenException oEx)
				{
					bool bRejected = true;
					m_oDocsRs.set_FieldValue ("Rejected", bRejected);
					if(oEx.Message != null)
					{
						m_oDocsRs.set_FieldValue ("Note", oEx.Message);
					}
					else
					{
						m_oDocsRs.set_FieldValue ("Note", "");
					}
					m_oDocsRs.Update();
					int lCurOrderNumber = m_oDocsRs.get_FieldValueLong ("OrderNumber");
					IKdoCommand oCommand = m_oDatabase.GetNewCommand ("procUpdateOrderNumbOfDocUndBch", CommandType.KTQ_CMD_STOREDPROCEDURE);
					oCommand.AddParameter ("lCurrentOrderNumber", lCurOrderNumber, 0, ParameterType.KTQ_PARAM_INPUT);
					oCommand.Execute (false);

					// materialize objects in db
					m_oDatabase.CommitTransaction ();
					throw;
				}
				catch(Exception)
				{
					m_oDatabase.RollbackTransaction ();
					throw;
				}
			}
		}


		/**************************************************************************
		 * CreateFoldersForDoc *
		 * Create a set of folders and hierarchies based on the folder class, the 
		 * folder folder rules and the folder's values for each level of the 
		 * hierarchy.  Returns a reference to the last folder created for the doc.
		 * The data that will be applied to a folder is processed before the
		 * folder is created (so that current data can be compared with the next)
		 **************************************************************************/
		private Folder CreateFoldersForDoc(Folder oParentFolder)
		{
			using(KdbLog oLog = new KdbLog())
			{
				//
				// Parameter check
				//
				oLog.Assert( ! (null == m_oDocsRs), "Precondition: null != m_oDocsRs");
				oLog.Assert( (m_oDocsRs.RowCount > 0), "Precondition: m_oDocsRs.RowCount > 0");
				oLog.Assert( ! (null == m_oDocFieldsRs), "Precondition: null != m_oDocFieldsRs");
				oLog.Assert( ! (null == m_oDatabase), "Precondition: null != m_oDatabase");
				oLog.Assert( ! (null == oParentFolder), "Precondition: null != oParentFolder");


				//
				// Init local variables
				//
				
				bool bIfaceAllFldrIndexFieldsBlank = true;
				bool bLastIfaceLevel = true;
				bool bEOF = false;
				int nCurrDocId = 0;
				int nFolderClassID = 0;
				int nNextLevel = 0;
				FolderRuleEnum eRuleType = FolderRuleEnum.eCreateOnUndefined;					//default = custom batch folder assumed
				Folder oCurrFolder = oParentFolder;									//custom batch folder is default
				Hashtable oFieldValuesHash = new Hashtable (Constants.HashInitIndexFieldsPerDoc);
				ArrayList oCurrLevelFolders = null;
				
				// as long as I have a valid row to read
				nCurrDocId = m_oDocFieldsRs.get_FieldValueLong ("DocID");
				int nDocId = 0;
				nDocId = m_oDocsRs.get_FieldValueLong ("DocID");
				oLog.Assert (nCurrDocId == nDocId, "Precondition: nDocID == nDocID_Doc");

				//
				// Execute Locical Processing
				//
				do
				{
					FolderRuleEnum eCreateOnIface = FolderRuleEnum.eCreateOnUndefined;
					int nCurrFolderIndexFieldID = 0;

					//
					// Skip parent folders to match the document field's level
					//
					oCurrFolder = SkipParentFolders(oCurrFolder);
					nNextLevel = 0 /*xLevel starts off 1 based*/;
					nNextLevel = m_oDocFieldsRs.get_FieldValueLong("xLevel");
					
					if (bLastIfaceLevel == true)
					{
						bIfaceAllFldrIndexFieldsBlank = true;
						oCurrLevelFolders = null;
						nFolderClassID = 0;
						nFolderClassID = m_oDocFieldsRs.get_FieldValueLong("FolderDefID");

						int nRuleType = 0;
						nRuleType = m_oDocFieldsRs.get_FieldValueLong("RuleType");
						eRuleType = (FolderRuleEnum) nRuleType;
					}
					
					nCurrFolderIndexFieldID = m_oDocFieldsRs.get_FieldValueLong("FolderIndexFieldID");
					
					FieldValue oFieldValue = new FieldValue();
					oFieldValue.Value = m_oDocFieldsRs.get_FieldValueString ("Value");
					oFieldValue.Confidence = m_oDocFieldsRs.get_FieldValueShort ("ConfidenceVal");
					oFieldValue.AutoIndexed = (0 != m_oDocFieldsRs.get_FieldValueShort ("AutoIndexed"))? true : false;
					oFieldValuesHash.Add(nCurrFolderIndexFieldID, oFieldValue);

					if (oFieldValue.Value != "")
					{
						// If either this is the first folder in a level or no matches for all previous index field 
						// values have been found, let any new value be a potential matched folder
						bool bNoIntersect = (bLastIfaceLevel == true || bIfaceAllFldrIndexFieldsBlank == true) ? true : false;
						oCurrLevelFolders = MatchExistingFolders(oCurrFolder, oCurrLevelFolders, bNoIntersect);

						bIfaceAllFldrIndexFieldsBlank = false;
					}
					else
					{
						eCreateOnIface = eRuleType;

						switch (eCreateOnIface)
						{
							case FolderRuleEnum.eCreateOnValueNotNull:
								break;
							case FolderRuleEnum.eCreateOnUniqValueNullAsWildcard:
								break;
							case FolderRuleEnum.eCreateOnUniqValueNullAsValue:
								oCurrLevelFolders = MatchExistingFolders(oCurrFolder, oCurrLevelFolders, bLastIfaceLevel);
								break;
							case FolderRuleEnum.eCreateOnUniqValueNullAsError:
								throw new ZallaFenException(this,
									ZallaFenRes.ZallaFenExceptionsEnum.eAFCUniqueValueBlankAsError,
									new object[] {nCurrFolderIndexFieldID});
							default:
								throw new ApplicationException("Rule type is invalid");
						}
					}

					m_oDocFieldsRs.MoveNext();
					if(m_oDocFieldsRs.EOF)
						bEOF = true;
					else
					{
						int nCurrDocFieldsLevel = 0;
						int nCurrDocFieldsDocID = 0;
						nCurrDocFieldsLevel = m_oDocFieldsRs.get_FieldValueLong ("xLevel");
						nCurrDocFieldsDocID = m_oDocFieldsRs.get_FieldValueLong ("DocID");
						
						//Level will account for the case where the folderclass's parent folders are omitted
						//OR the case where the folderclass has fewer levels than the default max
						if (oCurrFolder.Level == 0)		//special case OGP does not have to account for descendant matching default
							bLastIfaceLevel = (nCurrDocFieldsLevel == nNextLevel)? false : true;
						else
							bLastIfaceLevel = (nCurrDocFieldsLevel == oCurrFolder.Level)? false : true;
						
						// All Data for a doc have been read
						bEOF = (nCurrDocFieldsDocID == nCurrDocId)? false : true;
					}


					//
					// If last data read for level
					//
					if(true == bEOF || true == bLastIfaceLevel)
					{
						// Create proper folder (matched folders override rule)

						oCurrFolder = CreateFolderForLevel(oCurrLevelFolders, 
							oCurrFolder, 
							bIfaceAllFldrIndexFieldsBlank, 
							nFolderClassID, 
							oFieldValuesHash, 
							eRuleType);

						oFieldValuesHash = new Hashtable (Constants.HashInitIndexFieldsPerDoc);
					}
				}
				while (false == m_oDocFieldsRs.EOF && false == bEOF);


				return oCurrFolder;
			}
		}


		/**************************************************************************
		 * SkipParentFolders
		 * If a doc's index field values are only matching intertemediate levels in 
		 * the hirararchy...include defaults for levels that are missed.
		 **************************************************************************/
		private Folder SkipParentFolders (Folder oParentFolder)
		{
			Folder oCurrFolder = oParentFolder;
			int nCurrDocFieldsLevel = m_oDocFieldsRs.get_FieldValueLong("xLevel");

			while (nCurrDocFieldsLevel-1 > oCurrFolder.Level) //add 1 to the updated level because the 0 level doesnt have a delta of one.
			{
				if (oCurrFolder.LastChildFolderCreated != null) {
					oCurrFolder = oCurrFolder.LastChildFolderCreated;
				} else if (oCurrFolder.LastChildFolder () != null) {
					oCurrFolder = oCurrFolder.LastChildFolder ();
				} else {
					throw new ZallaFenException(this,
						ZallaFenRes.ZallaFenExceptionsEnum.eAFCNoCRForLevelNAndNoFolder,
						new object[] {nCurrDocFieldsLevel});
				}
			}

			return oCurrFolder;
		}


		/**************************************************************************
		 * MatchExistingFolders
		 * Compare the data from the document and applicaion rules to the existing
		 * folders in the batch.
		 **************************************************************************/
		private ArrayList MatchExistingFolders(Folder oParentFolder, ArrayList oPotentialFolderList, bool bNoIntersect)
		{
			if (null == oPotentialFolderList && false == bNoIntersect)
				return null;

			ArrayList oMatchingFolders = null;
			FolderRuleEnum eRuleType = FolderRuleEnum.eCreateOnUndefined;
			int nRule = 0;

			nRule = m_oDocFieldsRs.get_FieldValueLong("RuleType");
			eRuleType = (FolderRuleEnum) nRule;

			switch (eRuleType)
			{
				case FolderRuleEnum.eCreateOnUniqValueNullAsError:
				case FolderRuleEnum.eCreateOnUniqValueNullAsValue:
				case FolderRuleEnum.eCreateOnUniqValueNullAsWildcard:
				{
					int nFolderIndexFieldID = 0;
					string strFolderIndexFieldValue = null;
					ArrayList oFolderList = null;

					nFolderIndexFieldID = m_oDocFieldsRs.get_FieldValueLong("FolderIndexFieldID");
					strFolderIndexFieldValue = m_oDocFieldsRs.get_FieldValueString("Value");
					oFolderList = oParentFolder.GetChildFoldersWithValue(nFolderIndexFieldID, strFolderIndexFieldValue);

					if (bNoIntersect)
						oMatchingFolders = oFolderList;
					else
						oMatchingFolders = CreateIntersectFolderList (oPotentialFolderList, oFolderList);

					break;
				}

				case FolderRuleEnum.eCreateOnValueNotNull:
					oMatchingFolders = null;
					break;
				default:
					throw new ApplicationException("RuleType is invalid");
			}

			return oMatchingFolders;
		}



		private ArrayList CreateIntersectFolderList(ArrayList oFolderList1, ArrayList oFolderList2)
		{
			ArrayList oMergedList = null;

			if (null == oFolderList1 || null == oFolderList2)
				return null;

			for (int oIterator = 0; oIterator < oFolderList1.Count; oIterator++)
			{
				object oFolder = oFolderList1[oIterator];

				if (oFolderList2.Contains(oFolder))
				{
					if (null == oMergedList)
						oMergedList = new ArrayList();

					oMergedList.Add(oFolder);
				}
			}
			return oMergedList;
		}


		/**************************************************************************
		 * CreateFolderForLevel
		 * Depending on the prior data and user rules, create a new folder if 
		 * necessary.
		 **************************************************************************/
		private Folder CreateFolderForLevel(
			ArrayList oPotentialFolders, 
			Folder oParentFolder, 
			bool bAllBlank, 
			int nFolderClassID, 
			Hashtable oFieldValuesHash, 
			FolderRuleEnum eRuleType)
		{
			Folder oCreatedFolder = null;

			//
			// (bIfaceAllFldrIndexFieldsBlank == true || null == oCurrLevelFolders || oCurrLevelFolders.Count < 1)
			if (null == oPotentialFolders || oPotentialFolders.Count < 1)
			{
				if (true == bAllBlank && FolderRuleEnum.eCreateOnValueNotNull == eRuleType) {
					if (oParentFolder.LastChildFolderCreated != null) {
						oCreatedFolder = oParentFolder.LastChildFolderCreated;
					} else if (oParentFolder.LastChildFolder () != null) {
						oCreatedFolder = oParentFolder.LastChildFolder ();
					} else{
						throw new ZallaFenException(this,
							ZallaFenRes.ZallaFenExceptionsEnum.eAFCSRNonBlankValOrFolderRequired,
							null);
					}
				} else if (true == bAllBlank && FolderRuleEnum.eCreateOnUniqValueNullAsWildcard == eRuleType) {
					//nFolderClassID remains the same for all levels, (documentFolders.Level): 

					//CONFUSING...one iteration of CreateFolderForLevel creates both LastChildFolder and LastChildFolderCreatedInClass
					// 		Both are good because this if statement will always look for code to create a folder...as
					//		it should only occur at the bottom of a set.
					//		Both are BAD because any folder class may within the bounds described will use the same child folder
					//		...WHICH violates the notion of a unique value when one is defined for the folderclass
					if (oParentFolder.GetLastChildFolderCreatedInClass (nFolderClassID) != null)
						oCreatedFolder = oParentFolder.GetLastChildFolderCreatedInClass (nFolderClassID);
					else
						oCreatedFolder = oParentFolder.CreateChildFolder(nFolderClassID,
							m_oNewFoldersRs,
							oFieldValuesHash,
							m_oNewFolderFieldsRs,
							m_oDatabase);
				} else {
					oCreatedFolder = oParentFolder.CreateChildFolder(nFolderClassID,
						m_oNewFoldersRs,
						oFieldValuesHash,
						m_oNewFolderFieldsRs,
						m_oDatabase);
				}
			} 


			//
			// (bIfaceAllFldrIndexFieldsBlank == false && null != oCurrLevelFolders && oCurrLevelFolders.Count > 0)
			//
			else
			{
				int nFolderCount = oPotentialFolders.Count;

				if (nFolderCount > 0)
				{
					//Potentially have a tie between multiple potential folders....sham the choice out of curiosity?
					//	Looks like results are better if we return the LAST folder
					oCreatedFolder = (Folder) oPotentialFolders[nFolderCount - 1];		//pick last matched folder.....
				}
			}

			return oCreatedFolder;
		}


		/**************************************************************************
		 * CreateOpenRecordsets
		 * Opens the recordsets for the batch's documents, their folder fields and
		 * the new folders.
		 **************************************************************************/
		private void CreateOpenRecordsets()
		{
			IKdoCommand oDocCmd = m_oDatabase.GetNewCommand ("qryDocsDirectlyUnderBatch", CommandType.KTQ_CMD_STOREDPROCEDURE);
			m_oDocsRs = oDocCmd.OpenRecordset();
			m_oDocsRs.Table = "BatchDocument";

			IKdoCommand oDocFieldCmd = m_oDatabase.GetNewCommand ("qryFieldsOfDocsUnderBatch", CommandType.KTQ_CMD_STOREDPROCEDURE);
			m_oDocFieldsRs = oDocFieldCmd.OpenRecordset();

			m_oNewFoldersRs = m_oDatabase.OpenTableForInsert ("BatchFolder");

			//m_oNewFolderFieldsRs --> initializing in function CreateFolderCache ()
		}
		
		private void CloseOpenRecordsets()
		{
			CloseRecordset(m_oDocsRs);
			m_oDocsRs = null;

			CloseRecordset(m_oDocFieldsRs);
			m_oDocFieldsRs = null;

			CloseRecordset(m_oNewFoldersRs);
			m_oNewFoldersRs = null;
			
			CloseRecordset(m_oNewFolderFieldsRs);
			m_oNewFolderFieldsRs = null;
		}

		private void CloseRecordset(IKdoRecordset oKdoRecordset)
		{
			if(oKdoRecordset != null)
			{
				oKdoRecordset.Close();
				ReleaseComObject(oKdoRecordset);
			}
		}
	}


	internal class Folder
	{
		private Hashtable m_oLastChldFldrCreatedInClass = new Hashtable();

		private ArrayList m_oChildFolderList = new ArrayList (Constants.HashInitChildFoldersPerParentFolder);

		private int m_nFolderID;
		private int m_nFolderClassID;
		private int m_nFolderLevel;
		private Folder m_oParentFolder;
		private Folder m_oLastChildFolderCreated;
		private int m_nDocumentCount;
		private FieldHashTable m_oChildFolderFieldHashTable = new FieldHashTable();
		
		public Folder()
		{}

		public int FolderID
		{
			get {return m_nFolderID;}
		}

		public Folder LastChildFolderCreated
		{
			get {return m_oLastChildFolderCreated;}
		}

		public int DocumentCount
		{
			get
			{
				return m_nDocumentCount;
			}
			set
			{
				m_nDocumentCount = value;
			}
		}

		public Folder ParentFolder
		{
			get {return m_oParentFolder;}
		}

		public int Level
		{
			get {return m_nFolderLevel;}
		}

		public Folder GetLastChildFolderCreatedInClass (int nFolderClassID)
		{
			Folder oFolder = (Folder) m_oLastChldFldrCreatedInClass[nFolderClassID];
			return oFolder;
		}

		protected void SetLastChildFolderCreatedInClass (int nFolderClassID, Folder oFolder)
		{
			if (m_oLastChldFldrCreatedInClass.ContainsKey (nFolderClassID)) {
				m_oLastChldFldrCreatedInClass[nFolderClassID] = oFolder;
				return;
			}

			m_oLastChldFldrCreatedInClass.Add (nFolderClassID, oFolder);
		}


		/**************************************************************************
		 * LastChildFolder
		 * Returns the most recently added child folder, or null if there is none.
		 **************************************************************************/
		public Folder LastChildFolder()
		{
			Folder oFolder = null;
			int nFolderCount = 0;

			nFolderCount = m_oChildFolderList.Count;
			if (nFolderCount > 0) {
				oFolder = (Folder) m_oChildFolderList[nFolderCount-1];
			}

			return oFolder;
		}

		/**************************************************************************
		 * AddChildFolderFieldValue
		 * A value is normalized by case.  the cluster of tuples containing the key
		  * value pair (index field id, folder id) holds the index field value
		 **************************************************************************/
		public void AddChildFolderFieldValue(int nFolderFieldID, string strValue, Folder oChildFolder)
		{
			m_oChildFolderFieldHashTable.AddValue(nFolderFieldID, strValue, oChildFolder);
		}

		/**************************************************************************
		 * GetChildFoldersWithValue
		 * Returns the child folders holding the value for the given field, or null.
		 **************************************************************************/
		public ArrayList GetChildFoldersWithValue(int nFolderFieldID, string strValue)
		{
			return m_oChildFolderFieldHashTable.GetValue(nFolderFieldID, strValue);
		}

		/**************************************************************************
		 * AddChildFolder
		 * Called in context to CreateChildFolder - except called in the previous context
		 * where preexisting folders were read.
		 **************************************************************************/
		public Folder AddChildFolder(int nFolderID, int nFolderClassID)
		{
			// Assert nFolderID > 0
			// Assert nFolderClassID > 0

			Folder oChildFolder = new Folder();
			oChildFolder.m_nFolderID = nFolderID;
			oChildFolder.m_nFolderClassID = nFolderClassID;
			oChildFolder.m_nFolderLevel = m_nFolderLevel + 1;
			oChildFolder.m_oParentFolder = this;

			m_oChildFolderList.Add(oChildFolder);

			return oChildFolder;
		}

		
		/**************************************************************************
		 * CreateChildFolder
		 * Insert a record for the folder and store it in the set of folders...
		 **************************************************************************/
		public Folder CreateChildFolder (
			int nFolderClassID,
			IKdoRecordset oNewFolderRs,
			Hashtable oValuesHashTable,
			IKdoRecordset oFolderFieldRs,
			IKdoDatabase oKdoDatabase)
		{

			// Assert nFolderClassID > 0
			// Assert (null != oNewFolderRs)

			// Insert the folderClass and parentFolder into BatchFolder Table
			// Use the new folderID to add the item to the tree.
			oNewFolderRs.AddNew ();
			
			oNewFolderRs.set_FieldValue("FolderDefID", nFolderClassID);

			if (FolderID == 0) //0 means the batch folder.
				oNewFolderRs.set_FieldValue("ParentFolderID", DBNull.Value);
			else
				oNewFolderRs.set_FieldValue("ParentFolderID", FolderID);

			oNewFolderRs.set_FieldValue("OrderNumber", m_oChildFolderList.Count + 1);

			oNewFolderRs.Update ();

			int nChildFolderID = 0;
			nChildFolderID = oNewFolderRs.get_FieldValueLong ("FolderID");

			Folder oChildFolder = AddChildFolder (nChildFolderID, nFolderClassID);
			m_oLastChildFolderCreated = oChildFolder;
			SetLastChildFolderCreatedInClass (nFolderClassID, oChildFolder);

			// sets the data now....
			oChildFolder.CreateFolderFields(oFolderFieldRs, oValuesHashTable, oKdoDatabase);

			return oChildFolder;
		}

		/**************************************************************************
		 * MoveDocumentToFolder
		 * Assigns the document to this folder and stores its order number.
		 **************************************************************************/
		public void MoveDocumentToFolder(IKdoRecordset oDocRs)
		{
			m_nDocumentCount++;
			oDocRs.set_FieldValue("OrderNumber", m_nDocumentCount);
			oDocRs.set_FieldValue("FolderID", m_nFolderID);
			oDocRs.Update();
		}
		
		/**************************************************************************
		 * CreateFolderFields
		 * Given a mapping from IndexFieldID:Value, used for default folder construction
		 * the required folderclass and xlevel data
		 **************************************************************************/
		protected void CreateFolderFields(IKdoRecordset oNewFolderFieldRs, Hashtable oValuesHashTable, IKdoDatabase oKdoDatabase)
		{
			// Insert the record in the FolderMap
			// NOTE: Merged Create/Update FolderMap with CreateFolderFields so LevelComplete State does not need to be tracked.

			IKdoCommand oFolderClassCommand = oKdoDatabase.GetNewCommand ("#ProcUpdateFolderFields", CommandType.KTQ_CMD_TEXT);
			oFolderClassCommand.AddParameter ("FolderID", m_nFolderID, 0, ParameterType.KTQ_PARAM_INPUT);
			oFolderClassCommand.AddParameter ("FolderDefID", m_nFolderClassID, 0, ParameterType.KTQ_PARAM_INPUT);
			oFolderClassCommand.Execute (false);

			IKdoRecordset oFolderFieldRs = oNewFolderFieldRs.IndexedOpenChildRecordset (m_nFolderID);

			int nFldIndexID = 0;
			oFolderFieldRs.MoveFirst();

			while(oFolderFieldRs.EOF == false)
			{
				nFldIndexID = oFolderFieldRs.get_FieldValueLong("IndexFieldID");

				if(oValuesHashTable.ContainsKey(nFldIndexID))
				{
					FieldValue oFieldValue = (FieldValue)oValuesHashTable[nFldIndexID];

					if(oFieldValue != null)
					{
						oFolderFieldRs.set_FieldValue("Value", oFieldValue.Value);
						oFolderFieldRs.set_FieldValue("ConfidenceVal", oFieldValue.Confidence);
						oFolderFieldRs.set_FieldValue("AutoIndexed", oFieldValue.AutoIndexed);
						oFolderFieldRs.Update();
						// Insert the value into the Folders map
						m_oParentFolder.AddChildFolderFieldValue (nFldIndexID, oFieldValue.Value, this);
					}
				}
				oFolderFieldRs.MoveNext();
			}
		}
	}


	/*#############################################################################
	-------------------------- Constants -----------------------------------
	#############################################################################*/
	internal class Constants
	{
		// Hashtable sizing constants
		public const int HashInitIndexFieldsPerDoc = 11;
		public const int HashInitFolderFieldsPerBatch = 11;			//@active folders in a batch
		public const int HasInitDistinctValuesPerFolderField = 101;
		public const int HashInitFoldersPerValue = 101;
		public const int HashInitChildFoldersPerParentFolder = 101;

		public const int c_nHashInitPreexistingFolders = 101;
	}


	/*#############################################################################
	-------------------------- FieldValue -----------------------------------
	#############################################################################*/

	internal class FieldValue
	{
		private string m_strValue;
		private short m_nConfidence;
		private bool m_bAutoIndexed;

		public FieldValue()
		{
		}

		~FieldValue()
		{
		}

		public bool AutoIndexed
		{
			get {return m_bAutoIndexed;}
			set {m_bAutoIndexed = value;}
		}

		public short Confidence
		{
			get {return m_nConfidence;}
			set {m_nConfidence = value;}
		}

		public string Value
		{
			get {return m_strValue;}
			set {m_strValue = value;}
		}
	}

	
	/*#############################################################################
	-------------------------- FieldHashTable -----------------------------------
	#############################################################################*/

	internal class FieldHashTable
	{
		// Key: Field ID; Value: ValueHashTable
		private Hashtable m_oFieldHashTable = new Hashtable(Constants.HashInitIndexFieldsPerDoc);

		public void AddValue(int nFolderIndexFieldID, string strValue, Folder oFolder)
		{
			// Add Field and all values for field to table if they don't already exist
			ValueHashTable oValueHashTable = (ValueHashTable)m_oFieldHashTable[nFolderIndexFieldID];

			if(null == oValueHashTable)
			{
				// Create the new value table
				oValueHashTable = new ValueHashTable();

				// Add it to the hash
				m_oFieldHashTable.Add(nFolderIndexFieldID, oValueHashTable);
			}

			// Add each value with its folder list
			oValueHashTable.AddValue(strValue, oFolder);
		}

		// Value or null will be returned
		public ArrayList GetValue(int nFolderIndexFieldID, string strValue)
		{
			ValueHashTable oValueHashTable = (ValueHashTable)m_oFieldHashTable[nFolderIndexFieldID];

			if(null == oValueHashTable)
			{
				return null;
			}

			return oValueHashTable.GetValue(strValue);
		}

	}

	
	/*#############################################################################
	-------------------------- ZallaFenRes -----------------------------------
	#############################################################################*/
	internal class ZallaFenRes : DorvolinResourceManager
	{
		// Constructor calls the base class constructor
		public ZallaFenRes() : base(typeof(ZallaFenRes).FullName) {}

		// Module ID - used to report errors
		internal static string cm_strModuleID = "ZallaFen";


		// Error Messages
		 internal enum ZallaFenExceptionsEnum 
		{
			eAFCSRNonBlankValOrFolderRequired = 100,	// Fatal. Software error.
			eAFCNoCRForDocClassAndNoFolder,				// Fatal. No matchable folder or batch folder
			eAFCNoCRForLevelNAndNoFolder,				// Fatal. No Folder for the level can be discerned
			eAFCUniqueValueBlankAsError		 // Nonfatal. Document will be rejected.
		}; 
	}


	/*#############################################################################
	-------------------------- ValueHashTable -----------------------------------
	#############################################################################*/
	internal class ValueHashTable
	{
		// Key: Value; Value: FolderList
		private Hashtable m_oHashTable = new Hashtable(Constants.HasInitDistinctValuesPerFolderField);

		public void AddValue(string strValue, Folder oFolder)
		{
			ArrayList oFolderList = (ArrayList)m_oHashTable[strValue.ToUpper()];

			if (null == oFolderList)
			{
				oFolderList = new ArrayList ();
				//Create a FolderList and index the match of field id (above-parent) -> value used in matching
				//...basically this is a mapping of field value to folder list.
				m_oHashTable.Add(strValue.ToUpper(), oFolderList);
			}
			oFolderList.Add(oFolder);
		}

		// Returns List Of Folders or null
		public ArrayList GetValue(string strValue)
		{
			ArrayList hashList = (ArrayList) m_oHashTable[strValue.ToUpper()];

			return hashList;
		}
	}


	/*#############################################################################
	-------------------------- ZallaFenException -------------------------------
	#############################################################################*/
	internal class ZallaFenException : DorvolinException
	{
		internal const int cm_nSeverityError = 1;
		internal const int cm_nFacilityControl = 10;

		public ZallaFenException(
			object oSource,
			ZallaFenRes.ZallaFenExceptionsEnum eError,
			object[] oaParameters) : base("", oSource, (int)eError, GetErrorString(eError, oaParameters)){}
		
		public ZallaFenException(
			object oSource,
			Exception oInnerException,
			ZallaFenRes.ZallaFenExceptionsEnum nError,
			object[] oaParameters) : base("", oSource, (int)nError, GetErrorString(nError, oaParameters), null, oInnerException){}

		//Used for rethrowing DorvolinException types
		public ZallaFenException(DorvolinException oException) : base(oException){}
				
		protected static string GetErrorString( ZallaFenRes.ZallaFenExceptionsEnum nError, object[] oaParameters )
		{
			string strError = null;
			switch ( nError )
			{
				case ZallaFenRes.ZallaFenExceptionsEnum.eAFCNoCRForDocClassAndNoFolder:
				{
					strError = new ZallaFenRes().GetString((int)nError);
					break;
				}

				case ZallaFenRes.ZallaFenExceptionsEnum.eAFCNoCRForLevelNAndNoFolder:
				{
					if ( oaParameters != null )
						strError = new ZallaFenRes().GetFormattedString( (int)nError, oaParameters );
					break;
				}
				

				case ZallaFenRes.ZallaFenExceptionsEnum.eAFCSRNonBlankValOrFolderRequired:
				{
					strError = new ZallaFenRes().GetString((int)nError);
					break;
				}
				
				case ZallaFenRes.ZallaFenExceptionsEnum.eAFCUniqueValueBlankAsError:
				{
					if ( oaParameters != null )
						strError = new ZallaFenRes().GetFormattedString( (int)nError, oaParameters );
					break;
				}

				default:
				{
					strError = "Unknown Error";
					break;
				}
			}
			return strError;
		}
	};

	// The following enums relate to the AC DB
	public enum FolderRuleEnum
	{
		eCreateOnUndefined = 0,
		eCreateOnValueNotNull = 1,
		eCreateOnUniqValueNullAsError = 2,
		eCreateOnUniqValueNullAsValue = 3,
		eCreateOnUniqValueNullAsWildcard = 4
	};

	/// <summary>
	/// Interface for the AutoCreateFolders coclass.
	/// </summary>
	[Guid("8D581222-2527-4ed2-B01C-3ED3398C5FD1")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	public interface IAutoCreateFolders
	{
		bool AutoFolder(IKdoDatabase oKdoDatabase);

		string ErrorMessage
		{
			get;
		}
		// Dispose any hard links in data to external objects.
		void Dispose();
	}
}
