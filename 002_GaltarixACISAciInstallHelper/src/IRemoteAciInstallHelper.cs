/*
 * Finds remote ACI services and drives install-time operations on them over .NET Remoting, exposed
 * to COM for a setup program. InitAciService must run before the transaction, write and count
 * calls. It reads the AC path from the registry, loads forward.dll from the install path, and
 * passes the upload caches from the configuration to the forwarder's GetACIService. It then
 * connects a remoting proxy to the address this returns and stores it in m_oACIServerInstall,
 * which the other calls forward to, logging and rethrowing failures. The check methods read the
 * service list from the configuration, reconnect to each service in turn through the same shared
 * proxy, and collect "server,message" strings. RollBackTransaction retries with reconnects until a
 * deadline passes.
 */
namespace Galtarix.ACIS.AciInstallHelper
{
	using System;
	using System.Collections;
	using System.Text;
	using System.Reflection;
	using System.Runtime.InteropServices;
	using System.Runtime.Remoting;
	using System.Runtime.Remoting.Channels;
	using System.Runtime.Serialization.Formatters;
	using Galtarix.ACIS.ACISInterface;
	using Galtarix.RENLETEC.Log;

	/// <summary>
	/// Interface for the setup install helper
	/// </summary>
	[ComVisible(true)]
	[Guid("4B89D8D3-2D0C-4ffd-A71B-46C01E8E03B1")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IAciInstallHelper
	{
        void InitAciService();
		void BeginTransaction();
		void CommitTransaction();
		void RollBackTransaction();
        void WriteAciData(string strSourceName, IACIProperties colAciData);
		int TableRecordCount(string strTableName);
		int GetACIServiceCount(string strACServerFilesFolder);
		string [] CheckACIServiceForErrors(string strACServerFilesFolder);
		string [] CheckACIServiceForWarnings(string strACServerFilesFolder);
		bool VerifyExecuteRights();

	}

	/// <summary>
	/// Helper class to invoke server methods remotely for installer.
	/// </summary>
	[ComVisible(true)]
	[Guid("DCB563FD-CDED-451c-94B3-64A85CF67497")]
	[ClassInterface(ClassInterfaceType.None)]
	public class AciInstallHelper : IAciInstallHelper
	{
		#region Private Inner Enum
		/// <summary>
		/// CheckForWarnings starts at 1, so CheckForErrors is 2; the value only selects which
		/// remote check checkACIService calls.
		/// </summary>
		private enum ValidationCheck { CheckForWarnings = 1, CheckForErrors };
		#endregion

		#region Private and Protected Constants
		/// <summary>
		/// 5 * 60 * 1000 = 300000 ms, written into the proxy's channel sink "timeout" property by
		/// ConnectACIServerInstall.
		/// </summary>
		private const int cm_REMOTECLIENT_TIMEOUT_MS = 5 * 60 * 1000; //5 Min setting
		/// <summary>
		/// Number of minutes RollBackTransaction keeps retrying, counted from its first failure
		/// that is not an ACIServerException.
		/// </summary>
		private const int cm_ROLLBACK_TIMEOUT_MIN = 11;

		private const string cm_strServicesElement = "Services";
		private const string cm_strServiceElement = "Service";
		private const string cm_strACISElement = "ACIS";
		/// <summary>
		/// Key attribute value that marks a Service element as an ACI service in getACIServiceList.
		/// </summary>
		private const string cm_strACIServiceAttribute = @"ACIS\ACI Service";
		private const string cm_strKeyAttribute = "Key";
		private const string cm_strHostAttribute = "Host";
		private const string cm_strPort = "Port";
		private const string cm_strFormatter = "HTTP";

		private const string cm_strACIServerElement = "ACIServer";
		private const string cm_strCacheNumber = "Number";
		private const string cm_strCachePath = "Path";
		private const string cm_strAciUpload = "ACIUpload";

		#endregion

		#region Private CustomAction Invokation Constants
		private const string cm_strACISHive = @"Software\Galtarix Image Products\Ascent Capture Internet Server";
		private const string cm_strACISInstallPath = "InstallPath";
		private const string cm_strACPath = "ACPath";
		private const string cm_strInstallPath = "InstallPath";

		private const string cm_strForwarderPath = @"bin\web\bin\forward.dll";
		private const string cm_strForwarderConfigNameSpace = "Galtarix.ACIS.IISForwarder.Config";
		#endregion

		#region Private Member Variables
		/// <summary>
		/// Address of the last service connected; HandleRollBackException reconnects to this same
		/// service.
		/// </summary>
		private string		  m_strACIService = "";
		/// <summary>
		/// Shared proxy, null until ConnectACIServerInstall succeeds. checkACIService overwrites it
		/// for every service, so after a check it points at the last service in the list.
		/// </summary>
		private IACIServerInstall m_oACIServerInstall = null;
		#endregion

        public void InitAciService()
        {
            // Registry AC path, then configured uploads, then the address resolved by the
            // forwarder, then a connected proxy, in that order.
            ConnectACIServerInstall(GetACIService(getACServerFilesFolder()));
        }

		public void BeginTransaction()
		{
			using ( KdbLog oKdbLog = new KdbLog ())
			{
				try
				{
					// Needs a proxy set by a prior InitAciService or check call.
					m_oACIServerInstall.BeginTransaction();
				}
				catch(Exception oException)
				{
					oKdbLog.Log (oException);
					throw;
				}	
			}
		}	
		
		public void CommitTransaction()
		{
			using ( KdbLog oKdbLog = new KdbLog ())
			{
				try
				{
					m_oACIServerInstall.CommitTransaction();
				}
				catch(Exception oException)
				{
					oKdbLog.Log (oException);
					throw;
				}
			}
		}	
		
		public void RollBackTransaction()
		{
			using(KdbLog oKdbLog = new KdbLog ())
			{
				// Placeholder only; the real deadline is set on the first failure, so the wait
				// counts from that failure rather than from entry.
				DateTime dtEndTime = DateTime.Now;

				int nWaitCount = 1;
				
				bool bNotComplete = true;
				// The loop ends only through the return after a successful rollback or through an
				// exception from this method or HandleRollBackException.
				while(bNotComplete)
				{
					try
					{
						m_oACIServerInstall.RollbackTransaction();
						return;
					}
					catch (ACIServerException oACIServerException)
					{
						// Errors reported by the server itself are rethrown at once without
						// retrying; any other exception goes to the retry path below.
						oKdbLog.Log (oACIServerException);
						throw;
					}					
					catch (Exception oRollBackExeception)
					{
						// On the first try we want to set the transction time out
						if(1 == nWaitCount)
						{
							// For example, a first failure at 10:00 sets the deadline to 10:11;
							// nWaitCount becomes 2, so later failures keep that deadline.
							dtEndTime = DateTime.Now.AddMinutes(cm_ROLLBACK_TIMEOUT_MIN);
							nWaitCount++;
						}

						// Logs, reconnects and sleeps one second, then throws the original
						// exception if the deadline has passed; otherwise it returns and the loop
						// retries.
						HandleRollBackException(dtEndTime, oRollBackExeception);
					}
				}
			}
		}

        public void WriteAciData(string strSourceName, IACIProperties oACIProperties)
        {
            using ( KdbLog oKdbLog = new KdbLog ())
            {
                try
                {
                    m_oACIServerInstall.WriteAciData(strSourceName, oACIProperties);
                }
                catch(Exception oException)
                {
                    oKdbLog.Log (oException);
                    throw;
                }
            }
        }

        /// <summary>
		/// Get the record count from the passed table
		/// </summary>
		/// <param name="strTableName">Acis table to count</param>
		/// <returns>Number of records in the passed table</returns>
		public int TableRecordCount(string strTableName)
		{
			int nRecordCount = 0;
			using ( KdbLog oKdbLog = new KdbLog ())
			{
				try
				{
					// The remote count is converted through its text form, so a value whose text
					// is not an integer raises FormatException, which is logged and rethrown.
					nRecordCount = int.Parse(m_oACIServerInstall.TableRecordCount(strTableName).ToString());
				}
				catch(Exception oException)
				{
					oKdbLog.Log (oException);
					throw;
				}
			}
			return nRecordCount;
		}

		public int GetACIServiceCount(string strACServerFilesFolder)
		{
			using ( new KdbLog ())
			{
				IDictionary colAciServices = null;

				// Get the list of ACIS Services from Config.acis.
				colAciServices = getACIServiceList(strACServerFilesFolder);

				// Counts Service entries under Services/ACIS whose Key matches; the count is 0 if
				// either element is missing.
				return colAciServices.Count;
			}

		}

		public string [] CheckACIServiceForErrors(string strACServerFilesFolder)
		{
			using ( new KdbLog ())
			{
				string [] strResults = null;
				
				// Yields one "server,message,..." string per service that reported errors or whose
				// check threw.
				strResults = checkACIService(strACServerFilesFolder, ValidationCheck.CheckForErrors);

				return strResults;
			}
		}

		public string [] CheckACIServiceForWarnings(string strACServerFilesFolder)
		{
			using ( new KdbLog ())
			{
				string [] strResults = null;
				
				strResults = checkACIService(strACServerFilesFolder, ValidationCheck.CheckForWarnings);

				return strResults;
			}
		}

		public bool VerifyExecuteRights()
		{
			using ( KdbLog oKdbLog = new KdbLog() )
			{
				Assembly oAssembly = null;
				Object oRemotingConfig = null;
				MethodInfo oExecutableConfig = null;

				bool bResults = false;

				try
				{
					// Strong name not required.  The forwarder device is being pulled from the local off as the "current" version of forward.dll will always be the
					// one for this installation
					oAssembly = Assembly.LoadFrom(System.IO.Path.Combine(GetACISRegistrySetting(cm_strACISInstallPath), cm_strForwarderPath));
					if(null != oAssembly)
					{
						oRemotingConfig = oAssembly.CreateInstance(cm_strForwarderConfigNameSpace);
						if(null != oRemotingConfig)
						{
							oExecutableConfig = oRemotingConfig.GetType().GetMethod("IsExecutable");
							
							if(null != oExecutableConfig)
							{
								// The return value of IsExecutable is ignored; true means only
								// that the call completed without throwing.
								oExecutableConfig.Invoke(oRemotingConfig, null);

								bResults = true;
							}
						}
					}
				}
				catch(TargetInvocationException oTargetException)
				{
					// Reflection wraps exceptions thrown by IsExecutable, so the inner one is
					// logged and false is returned.
					oKdbLog.Log(oTargetException.InnerException);
	
					// Do not rethrow
				}
				catch(Exception oException)
				{
					oKdbLog.Log(oException);

					// Do not rethrow
				}

				return bResults;
			}
		}

		#region Private Methods
		
		private void ConnectACIServerInstall(string strAciService)
		{
			// Get ACIS Server
			string strServiceUri = "";

			using ( KdbLog oKdbLog = new KdbLog ())
			{
				// Cleared first so that a failed connect leaves no earlier proxy in place.
				m_oACIServerInstall = null;

				IACIServerInstall oACIServerInstall = null;

				m_strACIService = strAciService;

				strServiceUri = string.Format("{0}/{1}", strAciService, "IACIServerInstall");
				if(-1 == strServiceUri.IndexOf("http://"))
				{
					strServiceUri = "http://" + strServiceUri;
				}

				oKdbLog.LogVariable ("strServiceUri",strServiceUri);

				try
				{
					oACIServerInstall = (IACIServerInstall) RemotingServices.Connect(typeof(IACIServerInstall), strServiceUri);
					
					// Change the time out from the default 60 seconds to 5 min.
					IDictionary channelProperties = 
					ChannelServices.GetChannelSinkProperties(oACIServerInstall);
					// Set on this proxy's channel sink properties, so every reconnect applies it
					// again to the new proxy.
					channelProperties["timeout"] = cm_REMOTECLIENT_TIMEOUT_MS;
				}
				catch(Exception oException)
				{
					// Perform general error handling.
					oKdbLog.Log(oException);
					throw;
				}
			
				// Set unvalidated interface to the preconfigured interface.
				m_oACIServerInstall = oACIServerInstall;
			}
		}
		
		private IDictionary getACIServiceList(string strACServerPath)
		{
			using ( KdbLog oKdbLog = new KdbLog ())
			{
				Galtarix.ACConfiguration.ACConfig  oACConfig = new Galtarix.ACConfiguration.ACConfig();
				// Keys are 0-based ints in document order; checkACIService relies on this when it
				// reads colAciServices[i] for i from 0 to Count - 1.
				IDictionary colServices = new SortedList();
				Galtarix.RENLETEC.Xml.DataElement oRootElement = new Galtarix.RENLETEC.Xml.DataElement();
				Galtarix.RENLETEC.Xml.DataElement oServicesElement = new Galtarix.RENLETEC.Xml.DataElement();
				Galtarix.RENLETEC.Xml.DataElement oACISElement = new Galtarix.RENLETEC.Xml.DataElement(); 
				
				try
				{
                    // The configuration reader is given %temp%\Ascent as its output location.
                    string strTempOutputPath = System.IO.Path.Combine(System.Environment.GetEnvironmentVariable("temp"), "Ascent"); 

					// Read Config
					oACConfig.Initialize (strACServerPath, strTempOutputPath);
					oRootElement.SetXmlString(oACConfig.Read());

					oServicesElement = oRootElement.FindChildElementByName(cm_strServicesElement);
					if(null != oServicesElement)
					{
						oACISElement = oServicesElement.FindChildElementByName(cm_strACISElement);
						if(null != oACISElement)
						{
							System.Collections.IEnumerator oACIServices = oACISElement.FindChildElementsByAttribute(cm_strServiceElement, cm_strKeyAttribute, cm_strACIServiceAttribute);

							int i = 0;
							while(oACIServices.MoveNext())
							{
								Galtarix.RENLETEC.Xml.DataElement oACIServiceElement = (Galtarix.RENLETEC.Xml.DataElement)oACIServices.Current;
								// Each entry is "Host:Port", e.g. Host "srv1" and Port "8080" give
								// "srv1:8080"; RemoveServicePort later cuts this at the last
								// colon.
								colServices.Add(i, oACIServiceElement.GetStringAttribute(cm_strHostAttribute) 
									+ ":" 
									+ oACIServiceElement.GetStringAttribute(cm_strPort));
								i++;
							}
						}
					}
				}
				catch(Exception oException)
				{
						
					oKdbLog.Log(oException);
					throw;
				}
				return colServices;
			}
		}

		private SortedList getACIUploadList(string strACServerPath)
		{
			using ( KdbLog oKdbLog = new KdbLog ())
			{
				Galtarix.ACConfiguration.ACConfig  oACConfig = new Galtarix.ACConfiguration.ACConfig();
				SortedList colUploadList = new SortedList();
				Galtarix.RENLETEC.Xml.DataElement oRootElement = new Galtarix.RENLETEC.Xml.DataElement();
				Galtarix.RENLETEC.Xml.DataElement oFormatter = new Galtarix.RENLETEC.Xml.DataElement();
                string strTempOutputPath = System.IO.Path.Combine(System.Environment.GetEnvironmentVariable("temp"), "Ascent"); 

				// Initialize runs outside the try, so its failures propagate without being logged
				// here.
				oACConfig.Initialize (strACServerPath, strTempOutputPath);
				try
				{
					oRootElement.SetXmlString(oACConfig.Read());

					oFormatter = oRootElement.FindChildElementByName(cm_strACIServerElement);
					if(null != oFormatter)
					{
						// Only one Formatter Element
						// Get Configured Aci Uploads
						System.Collections.IEnumerator oACIUploadList = oFormatter.GetChildElements();
						while(oACIUploadList.MoveNext())
						{
							Galtarix.RENLETEC.Xml.DataElement oCacheElement = (Galtarix.RENLETEC.Xml.DataElement)oACIUploadList.Current;
							// Every child of the ACIServer element is taken as a cache entry keyed
							// "ACIUpload" plus its Number, e.g. Number "2" gives "ACIUpload2",
							// mapped to its Path. A repeated Number makes SortedList.Add throw,
							// which is logged and rethrown.
							colUploadList.Add(cm_strAciUpload + oCacheElement.GetStringAttribute(cm_strCacheNumber), oCacheElement.GetStringAttribute(cm_strCachePath));
							oKdbLog.LogVariable ("Cache"+ oCacheElement.GetStringAttribute(cm_strCacheNumber),oCacheElement.GetStringAttribute(cm_strCachePath));
						}
					}
				}
				catch(Exception oException)
				{
					oKdbLog.Log(oException);
					throw;
				}
				return colUploadList;
			}
		}
		
		private string [] checkACIService(string strACServerPath, ValidationCheck eACIServiceCheck)
		{
			string [] strRetVals = null;
			using ( KdbLog oKdbLog = new KdbLog ())
			{
				StringBuilder sResultString = null;
				ArrayList oPendingResults = new System.Collections.ArrayList();
				// Get the list of ACIS Services from Config.acis.
				IDictionary colAciServices = getACIServiceList(strACServerPath);

				// Verify each ACIS Service.
				for(int i = 0; i < colAciServices.Count; i++)
				{	
					oKdbLog.LogVariable ("CheckACIServiceForWarnings",colAciServices[i]);

					// Replaces the shared proxy and m_strACIService with this service before it is
					// checked.
					ConnectACIServerInstall(colAciServices[i].ToString());

					try
					{
						// Verify ACIS Service
						switch(eACIServiceCheck)
						{
							case ValidationCheck.CheckForWarnings:
								strRetVals = m_oACIServerInstall.CheckServiceForWarnings();
								break;
							
							case ValidationCheck.CheckForErrors:
								strRetVals = m_oACIServerInstall.CheckServiceForErrors();
								break;
						}

						// Keep so we know total number of servers with error messages.
						if(0 < strRetVals.Length)
						{
							// Add server name to beggining
							sResultString = new StringBuilder(RemoveServicePort(colAciServices[i].ToString()));
						}

						foreach(string strAnyResult in strRetVals)
						{
							// Note:  The "," is used to seperate specific error strings from the ACIS Service name.
							sResultString.Append(",");
							sResultString.Append(strAnyResult);

						}
					}
					catch(Exception oException)
					{
						oKdbLog.Log(oException);

						// Add server name to beginning
						sResultString = new StringBuilder(RemoveServicePort(colAciServices[i].ToString()));

						// Note:  The "," is used to seperate specific error strings from the ACIS Service name.
						sResultString.Append(",");
						sResultString.Append(oException.Message);
						
					}
					finally
					{
						// The entry is recorded on both the success and the failure path, and the
						// builder is reset so the next service starts fresh.
						if(null != sResultString)
						{
							oPendingResults.Add(sResultString.ToString());
							sResultString = null;
						}
					}
				}
                // Empty when the list is empty or no service produced an entry; the loop's last
                // remote result is discarded here.
                strRetVals = (string[]) oPendingResults.ToArray(typeof(string));
			}
			return strRetVals;
		}

		private string GetACISRegistrySetting(string strSetting)
		{
			Microsoft.Win32.RegistryKey oRegKey = null;
			string strSetting2Use = null;
			try
			{
				// Reads from HKLM; the finally block closes the key even if GetValue throws.
				oRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(cm_strACISHive);
				strSetting2Use = (string)oRegKey.GetValue(strSetting);
			}
			finally
			{
				//ALWAYS Close this so the Registry doen't hang
				if (null != oRegKey)
				{
					oRegKey.Close();
					oRegKey = null;
				}
			}			

			return strSetting2Use;
		}

		private string GetACIService(string strACServerPath)
		{
			using ( KdbLog oKdbLog = new KdbLog() )
			{
				Assembly oAssembly = null;
				Object oRemotingConfig = null;
				MethodInfo oACIService = null;
				Object oACIServiceResults = null;
				string strACIService = "";
				
				try
				{
					// Strong name not required.  The forwarder device is being pulled from the local off as the "current" version of forward.dll will always be the
					// one for this installation
					oAssembly = Assembly.LoadFrom(System.IO.Path.Combine(GetACISRegistrySetting(cm_strACISInstallPath), cm_strForwarderPath));
					if (null == oAssembly)
					{
						throw new System.DllNotFoundException(System.IO.Path.Combine(GetACISRegistrySetting(cm_strACISInstallPath), cm_strForwarderPath));
					}

					oRemotingConfig = oAssembly.CreateInstance(cm_strForwarderConfigNameSpace);

					// Call the GetACIService with the SortedList as a parameter.
					Type [] oActuallCallingParameter = new Type [1];
					// Requests the exact GetACIService(SortedList) overload.
					oActuallCallingParameter [0] = Type.GetType("System.Collections.SortedList");

					oACIService = oRemotingConfig.GetType().GetMethod("GetACIService", oActuallCallingParameter);
					
					// Convert Key/Value to Sorted List Types
					SortedList oACIUploads = getACIUploadList(strACServerPath);

					object[] oGetASIServiceParameter = new object[1];
					oGetASIServiceParameter[0] = oACIUploads;

					// The forwarder's result is turned into text with ToString and used as the
					// service address for ConnectACIServerInstall.
					oACIServiceResults = oACIService.Invoke(oRemotingConfig, oGetASIServiceParameter);

					strACIService = oACIServiceResults.ToString();

				}
				catch(TargetInvocationException oTargetException)
				{
					oKdbLog.Log(oTargetException.InnerException);
					// The reflection wrapper is removed so callers receive the forwarder's own
					// exception.
					throw oTargetException.InnerException;
				}
				catch(Exception oException)
				{
					oKdbLog.Log(oException);
					throw; 
				}
				return strACIService;
			}
		}

		private string getACServerFilesFolder()
		{
			using ( new KdbLog() )
			{
				return GetACISRegistrySetting(cm_strACPath);
			}
		}

		private void HandleRollBackException(DateTime oEndTime, Exception oRollBackExeception)
		{
			using ( KdbLog oKdbLog = new KdbLog ())
			{
				try
				{
					// Log 
					oKdbLog.Log(oRollBackExeception);

					// Reconnect in case we lost our does the connection 
					ConnectACIServerInstall(m_strACIService);

					// Give db time to catch up.
					System.Threading.Thread.Sleep(1000);

					// Check if our time is up.
					if(oEndTime < DateTime.Now)
					{
						// Past the deadline the original rollback exception is rethrown. A failed
						// reconnect above also ends the retries, because it is rethrown through
						// the catch below.
						throw oRollBackExeception;
					}
				}
				catch(Exception oException)
				{
					oKdbLog.Log(oException);
					throw; 
				}
			}
		}

		private string RemoveServicePort(string strServiceName)
		{
			using ( new KdbLog() )
			{
				int nLength = 0;
				string strServer = "";

				// For example, "srv1:8080" has its last colon at index 4, so the result is "srv1".
				nLength = strServiceName.LastIndexOf(":");
				strServer = strServiceName.Substring(0, nLength);
				return strServer;
			}
		}
		#endregion
	}

}
