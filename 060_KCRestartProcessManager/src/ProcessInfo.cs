/*
 * Records one process or service to stop, together with flags that callers set as that work
 * proceeds. ProcessInfoList wraps these records in an ArrayList for XML serialization. Each record
 * is written as a "KCProcessInfo" element under a "KCRestartProcessInfoList" root. The public
 * properties travel through XML. The live ServiceController and Process objects are reached only
 * through the Get and Set methods, so they are not serialized. SetService and SetProcess attach
 * those objects and copy their name or ID, falling back to null or 0 if reading that value throws.
 */
using System;
using System.Diagnostics;
using System.Collections;
using System.Xml.Serialization;
using System.ServiceProcess;

namespace KCRestartProcessManager
{
    [Serializable]
    [XmlRoot(ElementName = "KCRestartProcessInfoList")]
   public class ProcessInfoList
    {

        public ProcessInfoList()
        {
            // Items is created here, so a new or deserialized list can be added to without a null
            // check.
            Items = new ArrayList();
        }

        /// <summary>
        /// Giving the element type lets each ArrayList entry be written as a KCProcessInfo element
        /// directly under the root, with no wrapping array element.
        /// </summary>
        [XmlElement(Type = typeof(ProcessInfo), ElementName = "KCProcessInfo")]
        public ArrayList Items;

    }

    [Serializable]
    public class ProcessInfo
	{
		private int					m_nProcessID = 0;			//	input value OR processes with this name to stop
		private bool				m_bIsService = false;
		private string				m_strName = null;			//	input value of process(es) to stop

		private string				m_strServiceName = null;
		private int					m_nServiceStartType;
		private bool				m_bServiceStopped = false;
		private bool				m_bServiceStartTypeModified = false;
		/// <summary>
		/// There is no initializer, so this starts false like the other flags.
		/// </summary>
		private bool				m_bStopAttemptFailed;
		private bool				m_bApplicationStopped = false;
		
		private ServiceController	m_oService = null;
		private Process				m_oProcess = null;
		
		public string ProcessName
		{
			get { return m_strName; }
			set { m_strName = value; }
		}
		
		public int ProcessID
			{
				get { return m_nProcessID; }
				set { m_nProcessID = value; }
			}

		public bool IsService
			{
				get { return m_bIsService; }
				set { m_bIsService = value; }
			}

		public string ServiceName
		{
			get { return m_strServiceName; }
			set { m_strServiceName = value; }
		}

		public int ServiceStartType
		{
			get { return m_nServiceStartType; }
			set { m_nServiceStartType = value; }
		}

		public bool ServiceStopped
		{
			get { return m_bServiceStopped; }
			set { m_bServiceStopped = value; }
		}

		public bool ServiceStartTypeModified
		{
			get { return m_bServiceStartTypeModified; }
			set { m_bServiceStartTypeModified = value; }
		}

		public bool StopAttemptFailed
		{
			get { return m_bStopAttemptFailed; }
			set { m_bStopAttemptFailed = value; }
		}

		public bool ApplicationStopped
		{
			get { return m_bApplicationStopped; }
			set { m_bApplicationStopped = value; }
		}
		
		//----------------------------------------------------------------
		public void SetService( ServiceController oService )
		{
			m_oService = oService;
			// Passing null clears both the controller and this flag, but it leaves any earlier
			// service name in place.
			m_bIsService = ( m_oService != null );
			if ( m_oService != null )
			{
				try
				{
					// Reading ServiceName can throw, for example when the service cannot be found,
					// in which case the name becomes null.
					m_strServiceName = m_oService.ServiceName;
				}
				catch ( Exception )
				{
					m_strServiceName = null;
				}
			}
		}	//	SetService
		
		//----------------------------------------------------------------
		public ServiceController GetService()
		{
			return m_oService;
		}	//	GetService

		//----------------------------------------------------------------
		public Process GetProcess()
		{
			return m_oProcess;
		}	//	GetProcess

		//----------------------------------------------------------------
		public void SetProcess( Process oProcess )
		{
			m_oProcess = oProcess;
			// A null process, or one whose Id cannot be read, throws here. In that case the ID is
			// 0 while the stored object stays as given.
			try
			{
				m_nProcessID = oProcess.Id;
			}
			catch ( Exception )
			{
				m_nProcessID = 0;
			}
		}	//	SetProcess
	}
}
