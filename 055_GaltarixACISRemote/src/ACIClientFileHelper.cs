using System;
using System.IO;
using Galtarix.RENLETEC.Log;
using Galtarix.ACIS.ACISInterface;

namespace Galtarix.ACIS.Remote
{
	/// <summary>
	/// This class consist of methods that help in reading, writing files and comparing files.
	/// </summary>
	internal class ACIClientFileHelper
	{
		/// <summary>
		/// Get File's Last write time
		/// </summary>
		/// <param name="strFilePath"> Full file name. </param>
		/// <returns> last write time. </returns>
		public DateTime GetFileLastWriteTime(string strFilePath)
		{
			// Returns the local last write time, not UTC. The server's Modified is UTC, so convert
			// one side before comparing the two.
			using (KdbLog oLog = new KdbLog())
			{
				// A missing file yields this fixed local date instead of an exception, so callers
				// always get a value to compare.
				DateTime dtLastWriteTime = new DateTime(1970,12,31);
				if (File.Exists(strFilePath))
				{
					// File.GetLastWriteTime returns local time.
					dtLastWriteTime = File.GetLastWriteTime(strFilePath);
				}
				oLog.LogVariable("LocalFileLastWriteTime",dtLastWriteTime);
				return dtLastWriteTime;
			}
		}

		/// <summary>
		/// This method writes a file part received in Hex binary format to a local file.
		/// </summary>
		/// <param name="oServerFile"> File part from the server</param>
		/// <param name="strLocalFile"> Name of the local file. </param>
		/// <param name="lStart"> start position. </param>
		public void WriteAciFile(IACIFile oServerFile, string strLocalFile, long lStart)
		{
			FileStream oFileStream = null;
	
			using (KdbLog oLog = new KdbLog())
			{
				BinaryWriter oWriter = null;

				// The last write time is copied from the server only after both streams are closed
				// in the finally block. Closing flushes buffered data, and that write could move
				// the time again. If writing fails, the exception is rethrown and the time is not
				// set. ToLocalTime is needed because File.SetLastWriteTime takes a local time. A
				// Modified value of Unspecified kind is treated as UTC.
				try
				{
					//Create directory, if it does not exist.
					Directory.GetParent(strLocalFile).Create();
					
					// A part at offset zero (or a negative lStart) uses FileMode.Create, which
					// truncates any existing file, so the first part always starts a fresh copy.
					// Later parts open the file as it is and write at lStart. Bytes beyond the end
					// of the new part stay in place. For example, three 4096-byte parts at offsets
					// 0, 4096 and 8192 fill bytes 0 to 12287.
					FileMode oFileMode = FileMode.Create;
					
					// overwrite the file
					if (lStart > 0)
					{
						oFileMode = FileMode.OpenOrCreate;
					}

					// FileShare.None keeps other readers and writers out until the stream is
					// closed.
					oFileStream = new FileStream(strLocalFile, oFileMode, FileAccess.Write, FileShare.None);
					// The seek must come before the writer is created so that the first byte lands
					// at lStart.
					oFileStream.Seek(lStart, SeekOrigin.Begin);
					oWriter = new BinaryWriter(oFileStream);
					oWriter.Write(oServerFile.Contents);
				}
				catch (Exception e)
				{
					//mostly file not closed or all data not written.
					oLog.Log(e);
					// A bare throw keeps the original stack trace.
					throw;
				}
				finally
				{
					// Closing the writer also closes the underlying stream. The second Close then
					// does nothing; it only matters when the writer was never created.
					if (oWriter != null)
					{
						oWriter.Close();                    
					}

					if (oFileStream != null)
					{
						oFileStream.Close();                    
					}
				}
				//Set the last write time as same as the other side 
				File.SetLastWriteTime(strLocalFile, oServerFile.Modified.ToLocalTime());
			}
		}

		/// <summary>
		/// This method compares a file given by client with a file received from the server. 
		/// </summary>
		/// <param name="oServerFile"> File from the server.</param>
		/// <param name="strLocalFile"> Name of the local file. </param>
		/// <returns> True, if files differ </returns>
		public bool CompareAciServerFile(IACIFilePart oServerFile, string strLocalFile)
		{
			// Starts as "different", so a missing local file, or one whose length differs from
			// oServerFile.Size, is reported as different without being read.
			bool		bAreFilesDifferent	= true;
			FileStream	oFileStream			= null;
			BinaryReader	oReader				= null;

			using (KdbLog oLog = new KdbLog())
			{
				try
				{
					if (File.Exists(strLocalFile))
					{
						FileInfo oFileInfo = new FileInfo(strLocalFile);
						// The cheap length check comes first, so the file is read only when the
						// sizes match.
						if (oServerFile.Size == oFileInfo.Length)
						{
							byte[] byFileContent = null;
							
							oFileStream = new FileStream(strLocalFile, FileMode.Open, FileAccess.Read, FileShare.Read);
							oReader = new BinaryReader(oFileStream);          
							// The whole file is read into memory at once.
							byFileContent = oReader.ReadBytes((int)oFileStream.Length);
							// Contents must hold the complete file. If it holds fewer bytes than
							// Size, the byte comparison fails on length and the result is
							// "different", even when the local file matches.
							bAreFilesDifferent = !CompareByteArray(byFileContent, oServerFile.Contents);
						}
					}
				}
				catch (Exception e)
				{
					oLog.Log(e);
					throw;
				}
				finally
				{
					// Reader closed before stream, as in WriteAciFile.
					if (oReader != null)
					{
						oReader.Close();
					}
					if (oFileStream != null)
					{
						oFileStream.Close();
					}
				}
				return bAreFilesDifferent;
			}
		}

		/// <summary>
		/// Compare ByteArray
		/// </summary>
		/// <param name="byArray1"> CharArray1 </param>
		/// <param name="byArray2"> CharArray2 </param>
		/// <returns> True, if byte arrays are identical </returns>
		private bool CompareByteArray(byte[] byArray1, byte[] byArray2)
		{
			bool bAreByteArraysEqual = true;

			using (new KdbLog())
			{
				// Both arrays must be non-null. Arrays of different length are unequal without
				// reading content. Two empty arrays count as equal.
				if (byArray1.Length == byArray2.Length)
				{
					System.Collections.IEnumerator oEnum1 = byArray1.GetEnumerator();
					System.Collections.IEnumerator oEnum2 = byArray2.GetEnumerator();

					// The enumerators advance in step. The equal length checked above means oEnum2
					// never runs out first. Current is a boxed byte, so Equals compares values.
					while (oEnum1.MoveNext())
					{
						oEnum2.MoveNext();
						if (!oEnum1.Current.Equals(oEnum2.Current))
						{
							bAreByteArraysEqual = false;
							break;
						}
					}
				}
				else
				{
					bAreByteArraysEqual = false;
				}

				return bAreByteArraysEqual;
			}
		} 
	}
	/// <summary>
	/// This class converts ACIClient web service exposed through the HTTP channel to an IACIClient interface to be used by
	/// ACIClient.
	/// </summary>
	public class ACIServerWrap:IACIClient, IACIClientV5, IACIClientV6, IACIClientV7
		, IACIClientV8, IACIClientV8b, IACIClientV9, IACIClientV9SP2FP3
	{
		/// <summary> 
		/// Handle to Web Service Handler.
		/// </summary>
		private IACIServer m_oACIService = null;

		/// <summary>
		/// Property for storing the Web Service Handler.
		/// </summary>
		public IACIServer ACIService
		{
			// Must be set before any other member is called; InternalExecute uses it without a
			// null check.
			set 
			{
				m_oACIService = value;
			}
			get 
			{
				return m_oACIService;
			}
		}

		/// <summary>
		/// Gets the file information for files that matched the search criteria
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="strRelativeFile">Relative filename</param>
		/// <param name="oModified">Filedate in UTC, equal or later than this date are returned (not equal!)</param>
		/// <returns>The File properties.</returns>
		public IACIFile GetFile(IACIRemoteInfo oInfo, string strRelativeFile, DateTime oModified)
		{
			// Each method packs its parameters into an object array in a fixed order for its
			// operation code. The service identifies arguments by position only, so reordering
			// elements changes the meaning of the call.
			object[] 	oInArgArray		= new object[3];

			oInArgArray[0]	= oInfo;
			oInArgArray[1]	= strRelativeFile;
			oInArgArray[2]	= oModified;

			return ( (IACIFile)InternalExecute( ACIClientOperationsEnum.GET_FILE, oInArgArray ) );
		}

		/// <summary>
		/// Gets the file information for files that matched the search criteria
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="strRelativeFile">Relative filename</param>
		/// <param name="strPath">Destination path</param>
		/// <param name="dtModified">Filedate in UTC, equal or later than this date are returned (not equal!) (pass null if no date)</param>
		/// <returns>The File properties.</returns>
		public IACIFile GetFileFromPath(IACIRemoteInfo oInfo, string strRelativeFile, string strPath, DateTime dtModified)
		{
			object[] 	oInArgArray		= new object[4];

			oInArgArray[0]	= oInfo;
			oInArgArray[1]	= strRelativeFile;
			oInArgArray[2]	= strPath;
			oInArgArray[3]	= dtModified;

			return ( (IACIFile)InternalExecute( ACIClientOperationsEnum.GET_FILE_FROM_PATH, oInArgArray ) );
		}

		/// <summary>
		/// Gets the properties of ACIS Administrative database
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="nACISAdminRevision">Revision that was downloaded last time, pass -1 if for first time.</param>
		/// <param name="dtmCurrentUTC">Current time in UTC</param>
		/// <returns>Collection of validation factor ID's and activation codes </returns>
		public IACIProperties GetAdminData(IACIRemoteInfo oInfo, int nACISAdminRevision, DateTime dtmCurrentUTC)
		{
			object[] oInArgArray = new object[3];
			oInArgArray[0]		 = oInfo;
			oInArgArray[1]		 = nACISAdminRevision;
			oInArgArray[2]		 = dtmCurrentUTC;

			return ( (IACIProperties)InternalExecute( ACIClientOperationsEnum.GET_ADMIN_DATA, oInArgArray ) );
		}
			
		/// <summary>
		/// Gets the status for specified TID.
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="oTid">TID</param>
		/// <returns>The current status of the TID (scheduled, active, completed, unknown)</returns>
		public ACITransferStatusEnum GetTIDStatus(IACIRemoteInfo oInfo, Guid oTid)
		{
			object[] oInArgArray = new object[2];
			oInArgArray[0]		 = oInfo;
			oInArgArray[1]		 = oTid;

			// Unboxing to the enum throws if the service returns no boxed status.
			return ( (ACITransferStatusEnum)InternalExecute( ACIClientOperationsEnum.GET_TID_STATUS, oInArgArray ) );
		}
			
		/// <summary>
		/// Executes an Up or Download action.
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="dtmCurrentUTC">Current server time in UTC.</param>
		/// <param name="eAction">Download or Upload.</param>
		/// <param name="oTid">If TID is empty, engine is going to create new TID.</param>
		/// <param name="nPriority">Priority, higher is higher.</param>
		/// <param name="bInteractive">Interactive operation or not.</param>
		/// <param name="nFileCache">Number of file transfer can have been be open in parallel.</param>
		/// <param name="oBatchRec">optional batch record</param>
		/// <returns>The current status of the TID (scheduled, active, completed, unknown)</returns> 
		public ACITransferStatusEnum Action( IACIRemoteInfo oInfo, DateTime dtmCurrentUTC, ACIActionEnum eAction, Guid oTid, 
			int nPriority, bool bInteractive, int nFileCache, IACIBatchRecord oBatchRec )
		{
			// Index order here differs from the six-argument overload: the UTC time sits at index
			// 1. oBatchRec may be null and is passed as is.
			object[] oInArgArray = new object[8];
			oInArgArray[0]		 = oInfo;
			oInArgArray[1]		 = dtmCurrentUTC;
			oInArgArray[2]		 = eAction;
			oInArgArray[3]		 = oTid;
			oInArgArray[4]		 = nPriority;
			oInArgArray[5]		 = bInteractive;
			oInArgArray[6]		 = nFileCache;
			oInArgArray[7]		 = oBatchRec;

			return ( (ACITransferStatusEnum)InternalExecute( ACIClientOperationsEnum.ACTION, oInArgArray ) );
		}

		/// <summary>
		/// Converts an offline activation into an online activation.
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="strOldActivation">offline vf activation code of the vf</param>
		/// <param name="strNewActivation">online vf activation code of the vf = response to challenge </param>
		/// <param name="nChallenge">challenge is empty if we did not get a response yet. if we got a response to our challenge, check the response with the challenge</param>
		/// <returns>if string is not empty, nChallenge is the new challenge for getting a response later on</returns>
		public string UseVolumeActivations(IACIRemoteInfo oInfo, string strOldActivation, string strNewActivation, ref int nChallenge)
		{
			object[]	oInArgArray		= new object[4];
			// Starts empty and must come back from Execute holding the new challenge at index 0.
			// If it is still empty, reading index 0 throws IndexOutOfRangeException.
			object[]	oRefArgArray	= new object[0];
			object		oRetVal			= null;

			oInArgArray[0]	= oInfo;
			oInArgArray[1]	= strOldActivation;
			oInArgArray[2]	= strNewActivation;
			// nChallenge travels in boxed, by value; its new value returns only through
			// oRefArgArray.
			oInArgArray[3]	= nChallenge;

			oRetVal = InternalExecute(ACIClientOperationsEnum.CONVERT_OFFLINE_ACTIVATION, oInArgArray, ref oRefArgArray);
			
			// Assigned only after Execute succeeds. When the service reports an exception,
			// nChallenge keeps its input value.
			nChallenge = (int) oRefArgArray[0];
			
			return (string) oRetVal;

		}

		/// <summary>
		/// Returns the most probable demo challenge
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="nChallenge">new challenge</param>
		/// <returns>challenge generated by the server</returns>
		public string GetFeatureActivation(IACIRemoteInfo oInfo, ref int nChallenge)
		{
			object[]	oInArgArray		= new object[2];
			object[]	oRefArgArray	= new object[0];
			object		oRetVal			= null;

			oInArgArray[0]	= oInfo;
			oInArgArray[1]	= nChallenge;

			oRetVal = InternalExecute(ACIClientOperationsEnum.GET_FEATURE_ACTIVATION, oInArgArray, ref oRefArgArray);
			
			// Same rule as UseVolumeActivations: index 0 of the ref array must be filled by the
			// service.
			nChallenge = (int)oRefArgArray[0];
			
			return (string)oRetVal;
		}

		/// <summary>
		/// Method used when the user needs to change a user's password,
		/// or even the User ID, during execution of an interactive action.  
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="strUserID">The user ID.</param>
		/// <param name="strOldPwd">The user's old password.</param>
		/// <param name="strNewPwd">The user's new password.</param>
		/// <returns>true, if user id and password are valid.</returns>
		public bool ChangeUser(IACIRemoteInfo oInfo, string strUserID, string	strOldPwd, string strNewPwd) 
		{
			object[]	oInArgArray		= new object[4];

			oInArgArray[0]	= oInfo;
			oInArgArray[1]	= strUserID;
			oInArgArray[2]	= strOldPwd;
			oInArgArray[3]	= strNewPwd;

			return (bool)InternalExecute(ACIClientOperationsEnum.CHANGE_USER,oInArgArray);
		}

		/// <summary>
		/// Read the connectivity information from the remote database.	
		/// </summary>
		/// <returns> IACIRemoteInfo</returns>
		public IACIRemoteInfo GetCentralSiteInfo()
		{
			// Passes null, not an empty array, as the argument list.
			return (IACIRemoteInfo)InternalExecute(ACIClientOperationsEnum.GET_CENTRAL_SITE_INFO, null);
		}
		

		/// <summary>
		/// Gets the 32 bit integer used as unique row id for an up/download action
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <returns>A unique row id.</returns>
		public int GetNewTID(IACIRemoteInfo oInfo)
		{
			object[]	oInArgArray		= new object[1];
			oInArgArray[0]				= oInfo;

			return (int)InternalExecute(ACIClientOperationsEnum.GET_NEW_TID, oInArgArray);
		}

		/// <summary>
		/// Gets the status for specified TID.
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="nTid">transfer id</param>
		/// <returns>current status of the TID (scheduled, active, completed, unknown).</returns>
		public ACITransferStatusEnum GetTIDStatus( IACIRemoteInfo oInfo, int nTid)
		{
			object[] oInArgArray = new object[2];
			oInArgArray[0]		 = oInfo;
			oInArgArray[1]		 = nTid;

			// The int overload uses GET_TID_STATUS2, while the Guid overload uses GET_TID_STATUS.
			// Swapping the codes would send a value of the wrong type.
			return ((ACITransferStatusEnum)InternalExecute(ACIClientOperationsEnum.GET_TID_STATUS2, oInArgArray));
		}

		/// <summary>
		/// Executes an up- or download action. The tranfer is executed in background. 
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="eAction">CI_DOWNLOAD or CI_UPLOAD.</param>
		/// <param name="nTid">If TID is empty, engine is going to create new TID.</param>
		/// <param name="nPriority">Higher priority gets worked on first.</param>
		/// <param name="bInteractive">=0 : Nothing is displayed and errors are propagated to the programmer,=1 : All data is displayed, for example username, password can be asked.</param>
		/// <param name="nFileCache">Number of file transfer can have been be open in parallel.</param>
		/// <returns>The current status of the TID: scheduled, active, completed, unknown.</returns> 
		public ACITransferStatusEnum Action( IACIRemoteInfo oInfo, ACIActionEnum eAction ,int nTid,int nPriority, bool bInteractive, int nFileCache)
		{
			object[] oInArgArray = new object[6];
			oInArgArray[0]		 = oInfo;
			oInArgArray[1]		 = eAction;
			oInArgArray[2]		 = nTid;
			oInArgArray[3]		 = nPriority;
			oInArgArray[4]		 = bInteractive;
			oInArgArray[5]		 = nFileCache;

			// ACTION2 belongs to this int-TID form, without the current time or the batch record.
			return ((ACITransferStatusEnum)InternalExecute(ACIClientOperationsEnum.ACTION2, oInArgArray));

		}

		/// <summary>
		/// Used for cusotm storage.
		/// </summary>
		/// <param name="strCustomStorage">The custom storage.</param>
		/// <param name="strIndexValue">Index Value.</param>
		/// <returns> String containing the path.</returns>
		public string Lookup(string strCustomStorage, string strIndexValue)
		{
			object[]	oInArgArray		= new object[2];

			// This operation takes no remote info; only the two strings are sent.
			oInArgArray[0]	= strCustomStorage;
			oInArgArray[1]	= strIndexValue;

			return (string)InternalExecute(ACIClientOperationsEnum.LOOKUP,oInArgArray);
		}

		/// <summary>
		/// Method used by the ACIS Batch Manager to query for Batches that are 
		/// in a state ready for download, and are assigned to the specified Scan Station.
		/// </summary>
		/// <param name="oInfo">remote VI.</param>
		/// <returns>An IACIPropeties object containing IACIBatch interface instances.</returns>
		public IACIProperties GetBatchesToDownload(IACIRemoteInfo oInfo)
		{
			ACIProperties oBatchesToDownloadProperties = new ACIProperties();

			object[] oInArgArray		= new object[1];
			oInArgArray[0]				= oInfo;

			// The cast is to the concrete ACIProperties class. Any other IACIProperties
			// implementation returned by the service throws InvalidCastException.
			oBatchesToDownloadProperties = 
				(ACIProperties)InternalExecute(ACIClientOperationsEnum.GET_BATCHES_TO_DOWNLOAD, 
				oInArgArray);

			return oBatchesToDownloadProperties;
		}

		/// <summary>
		/// Method used by the ACIS Batch Manager (ACI) to get the file information 
		/// that needs to be downloaded to the Scan Station for a particular Batch. 
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="strBatchGUID">ID of the batch whose properties are being requested.</param>
		/// <param name="bWantSetupData">Determine whether to get Setup Properties in IACIProperties object in addition to the Batch properties.</param>
		/// <returns>An IACIPropeties object, containing IACIBatch interface instance, representative of a particular Batch.  IACISetup interface instances are included if bWantSetupData = true.</returns>
		public IACIProperties GetBatchProperties(IACIRemoteInfo oInfo, string strBatchGUID, bool bWantSetupData)
		{
			ACIProperties oBatchProperties = new ACIProperties();

			object[] oInArgArray		= new object[3];
			oInArgArray[0]				= oInfo;
			oInArgArray[1]				= strBatchGUID;
			oInArgArray[2]				= bWantSetupData;

			// Same concrete cast as GetBatchesToDownload.
			oBatchProperties = 
				(ACIProperties)InternalExecute(ACIClientOperationsEnum.GET_BATCH_PROPERTIES, 
				oInArgArray);

			return oBatchProperties;
		}
		

		/// <summary>
		/// Method used by the ACIS Batch Manager (ACI) to update the download status of a Batch from its remote 
		/// repository.  The scanstation notifies the RVI of the download results, and the RVI notifies the CI.
		/// </summary>
		///	<param name="oInfo">Remote VI.</param>
		/// <param name="strBatchGUID">The ID of the batch whose properties are being updated.</param>
		/// <param name="eStatus">
		/// The new status of the batch.  This method will be called for each of three statuses:
		///   1) "In Progress",  2) "Complete",  and  3) "Remotely Deleted".
		/// </param>
		public void UpdateBatchDownloadStatus(IACIRemoteInfo oInfo, string strBatchGUID, InProgressStateEnum eStatus)
		{
			object[] oInArgArray		= new object[3];
			oInArgArray[0]				= oInfo;
			oInArgArray[1]				= strBatchGUID;
			oInArgArray[2]				= eStatus;

			// The return value is discarded; only an exception reported by the service reaches the
			// caller.
			InternalExecute(ACIClientOperationsEnum.UPDATE_BATCH_DOWNLOAD_STATUS, oInArgArray);
		}
		
		
		/// <summary>
		/// Method used by the ACIS Batch Manager (ACI) to notify that a batch is 
		/// remotely deleted from background/central site.
		/// </summary>
		/// <param name="oInfo">Remote VI.</param>
		/// <param name="strBatchGUID">The ID of the batch whose properties are being updated.</param>
		public void NotifyBatchRemotelyDeleted(IACIRemoteInfo oInfo, string strBatchGUID)
		{
			object[] oInArgArray		= new object[2];
			oInArgArray[0]				= oInfo;
			oInArgArray[1]				= strBatchGUID;

			InternalExecute(ACIClientOperationsEnum.NOTIFY_BATCH_REMOTELY_DELETED, oInArgArray);
		}

		/// <summary>
		/// Method used to check if published batch exist or not for job handler
		/// </summary>
		/// <param name="strBatchDefGUID">batchDef ID of PC for which script Id should be retrieved</param>
		/// <returns>true if published batch exist else false</returns>
		public bool HasPublishedBatchDef(string strBatchDefGUID)
		{
			object[] oInArgArray		= new object[1];
			oInArgArray[0]				= strBatchDefGUID;
			bool bPublishFlag;

			bPublishFlag = (bool)InternalExecute(ACIClientOperationsEnum.HAS_PUBLISHED_BATCH_DEF, 
				oInArgArray);

			return bPublishFlag;
		}


		/// <summary>
		/// Method used by the ACIS Batch Manager to query for files in a Scan Source's folder.
		/// </summary>
		/// <param name="strScanSourceFolderName">Name of the scan source folder.</param>
		public IACIProperties GetScanProfileFiles(string strScanSourceFolderName)
		{
			object[] oInArgArray		= new object[1];
			oInArgArray[0]				= strScanSourceFolderName;

			return (IACIProperties)InternalExecute(ACIClientOperationsEnum.GET_SCAN_PROFILE_FILES, 
				oInArgArray);
		}

		/// <summary>
		/// Method used to get file part.
		/// </summary>
		/// <param name="oInfo">Remote information.</param>
		/// <param name="strRelativeFile">Relative file.</param>
		/// <param name="dtModified">Filedate in UTC, equal or later than this date are returned (not equal!) (pass null if no date).</param>
		/// <param name="lStart">Position in ACIFile from where transfer of the data has to start.</param>
		/// <returns>The file part.</returns>
		public IACIFilePart GetFilePart(IACIRemoteInfo oInfo, string strRelativeFile, DateTime dtModified, long lStart)
		{
			object[] 	oInArgArray		= new object[4];

			oInArgArray[0]	= oInfo;
			oInArgArray[1]	= strRelativeFile;
			oInArgArray[2]	= dtModified;
			// lStart is boxed as a long, so index 3 carries an Int64.
			oInArgArray[3]	= lStart;

			return ( (IACIFilePart)InternalExecute( ACIClientOperationsEnum.GET_FILE_PART, oInArgArray ) );
		}

		/// <summary>
		/// Method used to check if published batch exist or not for job handler
		/// </summary>
		/// <param name="oInfo">Remote information.</param>
		/// <param name="strBatchDefGUID">batchDef ID of PC for which script Id should be retrieved</param>
		/// <returns>true if published batch exist else false</returns>
		public bool HasPublishedBatchDef2(IACIRemoteInfo oInfo, string strBatchDefGUID)
		{
			object[] oInArgArray		= new object[2];
			oInArgArray[0]				= oInfo;
			oInArgArray[1]				= strBatchDefGUID;
			bool bPublishFlag;

			bPublishFlag = (bool)InternalExecute(ACIClientOperationsEnum.HAS_PUBLISHED_BATCH_DEF2, 
				oInArgArray);

			return bPublishFlag;
		}


		/// <summary>
		/// Method used to update download status 
		/// </summary>
		/// <param name="oInfo">Remote information.</param>
		/// <param name="strStatus">Status of the batch</param>
		public void UpdateLastDownloadComplete(IACIRemoteInfo oInfo, string strStatus)
		{
			object[] oInArgArray		= new object[2];
			oInArgArray[0]				= oInfo;
			oInArgArray[1]				= strStatus;

			// The result is ignored; failures surface only as exceptions.
			InternalExecute(ACIClientOperationsEnum.UPDATE_LAST_DWLD_COMPLETE, oInArgArray);
		}

		private object InternalExecute(ACIClientOperationsEnum eOperation, object[] oArgArray)
		{
			// Operations with no ref outputs still pass an empty array, because Execute takes it
			// by reference.
			object[]	oRefArgArray	= new object[0];
			return InternalExecute( eOperation, oArgArray, ref oRefArgArray );
		}

		private object InternalExecute(ACIClientOperationsEnum eOperation, object[] oArgArray, ref object[] oRefArgArray)
		{
			// Starts as a plain object, not null. If Execute leaves it unchanged, callers that
			// cast to a value type or an interface throw InvalidCastException.
			object		oRetVal = new object();
			Exception	oException;
			// Execute reports failure by returning an Exception instead of throwing it. Throwing
			// it here records this method as the throw site.
			oException = m_oACIService.Execute(eOperation, oArgArray, ref oRetVal, ref oRefArgArray);
			if(oException != null)
			{			
				throw oException;
			}

			return oRetVal;
		}
	} 
}
