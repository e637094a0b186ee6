/*
 * Wraps one Windows service, named in the constructor, for the configuration utility. Stopping
 * goes through ServiceController and then polls the service list until the service reports
 * Stopped. Changing the account, reading the account, and reading or writing the description open
 * the service control manager and then the service through platform interop calls.
 * GrantServiceLogonRight gives an account the right to log on as a service through a COM policy
 * object.
 */
using System;
using Galtarix.RENLETEC.Interop;
using System.Runtime.InteropServices;

using System.ServiceProcess;
using System.Threading;
using System.ComponentModel;
using System.Security.AccessControl;
using System.Security.Authentication;
using Galtarix.PlatSDK;
using ACSvIntf;

namespace Galtarix.ACService.Utility
{
	/// <summary>
	/// Summary description for WindowsService.
	/// </summary>
	public class WindowsService
	{
		private string	m_strServiceName;

		public WindowsService(string strServiceName)
		{
			m_strServiceName = strServiceName;
		}

		/// <summary>
		/// Scans every installed service and compares the internal service name exactly, returning
		/// null when none matches; each call returns a fresh controller, so its Status reflects the
		/// state at enumeration time.
		/// </summary>
		public ServiceController FindService ( )
		{
			ServiceController[] ServiceArray = ServiceController.GetServices();
			foreach ( ServiceController Service in ServiceArray )
			{
				if ( Service.ServiceName == m_strServiceName )
				{
					return Service;
				}
			}
			return null;
		}

		public void StopService( ServiceController oServiceController )
		{
			// Only a running service is stopped; any other state returns at once without waiting.
			if (oServiceController.Status == ServiceControllerStatus.Running)
			{
				try
				{
					oServiceController.Stop();
				}
				catch (InvalidOperationException exc)
				{
					Win32Exception inner = exc.InnerException as Win32Exception;
					// Native error 5 is access denied, so it is rethrown as
					// UnauthorizedAccessException with the internal name in the message swapped
					// for the display name; every other failure propagates unchanged.
					if (inner != null && 5 == inner.NativeErrorCode)
					{
						throw new UnauthorizedAccessException(exc.Message.Replace(oServiceController.ServiceName, oServiceController.DisplayName), exc);
					}
					throw;
				}
				// Each pass looks the service up again to read a current status, and it pumps
				// window messages so the UI stays responsive; 50 passes of 100 ms end after about
				// five seconds and return without an error even if the service is still stopping.
				int nCount = 0;
				ServiceController oService = null;
				do
				{
					oService = FindService();
					if ( oService != null && oService.Status == ServiceControllerStatus.Stopped )
						return;
					System.Windows.Forms.Application.DoEvents();
					Thread.Sleep ( 100 );
					nCount++;
				}while ( nCount < 50 );
			}
		}

		/// <summary>
		/// Sets the service to run in its own process, start automatically with normal error
		/// control, and log on with the given account, password and display name, while the null
		/// arguments leave the binary path, load-order group and dependencies unchanged. If the
		/// service cannot be opened, the method returns without doing anything.
		/// </summary>
		public void ChangeServiceConfiguration(string strUserName, string strPassword, string strServiceDisplayName)
		{
			// First open a handle to the service control manager
			IntPtr ptrManager = Win32InteropServices.OpenSCManager(null, null, (int)Win32InteropServices.SCManagerAccess.SC_MANAGER_CREATE_SERVICE);
			IntPtr ptrService = Win32InteropServices.OpenService(ptrManager, m_strServiceName, (int)Win32InteropServices.ServiceAccess.SERVICE_CHANGE_CONFIG);
			if (ptrService != IntPtr.Zero)
			{
				try
				{
					bool	bRet = Win32InteropServices.ChangeServiceConfig(ptrService, (int) Win32InteropServices.ServiceType.SERVICE_WIN32_OWN_PROCESS, 
						(int) Win32InteropServices.ServiceStartType.SERVICE_AUTO_START, (int) Win32InteropServices.ServiceSeverity.SERVICE_ERROR_NORMAL,
						null, null, IntPtr.Zero, null, strUserName, strPassword, strServiceDisplayName);

					if ( bRet == false )
					{
						// The parameterless Win32Exception takes its code from
						// Marshal.GetLastWin32Error for the failed call.
						throw new Win32Exception();
					}
				}
				finally
				{
					if (ptrService != IntPtr.Zero)
						Win32InteropServices.CloseServiceHandle(ptrService);
					if (ptrManager != IntPtr.Zero)
						Win32InteropServices.CloseServiceHandle(ptrManager);
				}
			}
		}

		public bool GetServiceUserAccount ( out string strUserName, out string strDomain )
		{
			strUserName = "";
			strDomain = "";

			IntPtr ptrManager = Win32InteropServices.OpenSCManager(null, null, (int)Win32InteropServices.SCManagerAccess.SC_MANAGER_CONNECT);
			IntPtr ptrService = Win32InteropServices.OpenService(ptrManager, m_strServiceName, (int)Win32InteropServices.ServiceAccess.SERVICE_QUERY_CONFIG);
			if (ptrService != IntPtr.Zero)
			{
				Win32InteropServices.QUERY_SERVICE_CONFIG opService = new Win32InteropServices.QUERY_SERVICE_CONFIG();
				int size = 0;
				// The first call with no buffer only reports the needed byte count in size, and
				// the buffer is made at least the structure size so that PtrToStructure stays
				// inside it. The strings the structure points to live in the same buffer, so it is
				// freed only after they are copied.
				Win32InteropServices.QueryServiceConfig(ptrService, IntPtr.Zero, 0, out size);
				int nBufSize = Math.Max(size, Marshal.SizeOf(opService));
				IntPtr ptrConfig = Marshal.AllocHGlobal(nBufSize);
				if (Win32InteropServices.QueryServiceConfig(ptrService, ptrConfig, nBufSize, out size))
				{
					opService = (Win32InteropServices.QUERY_SERVICE_CONFIG)Marshal.PtrToStructure(ptrConfig, typeof(Win32InteropServices.QUERY_SERVICE_CONFIG));
					strUserName = Marshal.PtrToStringAuto ( opService.lpServiceStartName );
					// LocalSystem is returned as the user name with an empty domain.
					if ( strUserName != "LocalSystem" )
					{
						string	strActUser;
				
						strActUser = Marshal.PtrToStringAuto ( opService.lpServiceStartName );

						int idx = strActUser.IndexOf("@");
						if(idx > 0)
						{
							strUserName = strActUser.Substring(0, idx);
							strDomain = strActUser.Substring(idx+1);
						}
						else
						{
							strUserName = strActUser.Substring ( strActUser.IndexOf("\\")+1 );

							//change .\ to localmachine domain/name to be consistent with the enable service form
							if(strActUser[0] == '.')
								strDomain = System.Windows.Forms.SystemInformation.ComputerName; 
							else
								strDomain = strActUser.Substring(0, strActUser.IndexOf("\\"));
						}
					}
				}

				Marshal.FreeHGlobal(ptrConfig);
				Win32InteropServices.CloseServiceHandle(ptrService);
				Win32InteropServices.CloseServiceHandle(ptrManager);
				// True means only that the service could be opened; if reading its configuration
				// failed, the outputs stay empty.
				return true;
			}
			return false;
		}

		public void SetServiceDescription(string strDescription)
		{
			IntPtr ptrManager = IntPtr.Zero;
			IntPtr ptrService = IntPtr.Zero;
			IntPtr ptrDescLocal = IntPtr.Zero;

            try
            {
				ptrManager = Win32InteropServices.OpenSCManager(null, null, (int) Win32InteropServices.SCManagerAccess.SC_MANAGER_CREATE_SERVICE);
				ptrService = Win32InteropServices.OpenService(ptrManager, m_strServiceName, (int) Win32InteropServices.ServiceAccess.SERVICE_CHANGE_CONFIG);
				
				// The description is copied to unmanaged memory because SERVICE_DESCRIPTION
				// carries only a pointer, and the finally block frees that memory after the call.
				ptrDescLocal = System.Runtime.InteropServices.Marshal.StringToHGlobalAuto(strDescription);
				Win32InteropServices.SERVICE_DESCRIPTION opDescription;
				opDescription.lpDescription = ptrDescLocal;		
	
				Win32InteropServices.ChangeServiceConfig2(ptrService, (int) Win32InteropServices.InfoLevel.SERVICE_CONFIG_DESCRIPTION, ref opDescription);
			}
			finally
			{
				if(IntPtr.Zero != ptrDescLocal)
					Marshal.FreeHGlobal(ptrDescLocal);

				if (ptrManager != IntPtr.Zero)
					Win32InteropServices.CloseServiceHandle(ptrManager);
				if (ptrService != IntPtr.Zero)
					Win32InteropServices.CloseServiceHandle(ptrService);
			}
		}

		public string GetServiceDescription()
		{
			string	strDescription = "";
			IntPtr ptrManager = IntPtr.Zero;
			IntPtr ptrService = IntPtr.Zero;

			try
			{
				ptrManager = Win32InteropServices.OpenSCManager(null, null, (int) Win32InteropServices.SCManagerAccess.SC_MANAGER_CONNECT);
				ptrService = Win32InteropServices.OpenService(ptrManager, m_strServiceName, (int)Win32InteropServices.ServiceAccess.SERVICE_QUERY_CONFIG);
				if ( ptrService != IntPtr.Zero )
				{
					Win32InteropServices.SERVICE_DESCRIPTION opDesc = new Win32InteropServices.SERVICE_DESCRIPTION();
					int		nSize = 0;
					bool	bRet = Win32InteropServices.QueryServiceConfig2(ptrService, (int) Win32InteropServices.InfoLevel.SERVICE_CONFIG_DESCRIPTION, out opDesc,
						Marshal.SizeOf(opDesc), out nSize);
					// A failed query throws with the last Win32 error, while a service that cannot
					// be opened returns the empty string instead.
					if ( !bRet )
					{
						int lasterror = Marshal.GetLastWin32Error();
						throw new Win32Exception(lasterror);
					}

					strDescription = Marshal.PtrToStringAuto(opDesc.lpDescription);
				}
			}
			finally
			{
				if ( ptrService != IntPtr.Zero )
					Win32InteropServices.CloseServiceHandle(ptrService);
				if ( ptrManager != IntPtr.Zero )
					Win32InteropServices.CloseServiceHandle(ptrManager);
			}
			return strDescription;
		}

			
		public void GrantServiceLogonRight( string strAccount)
		{
			if (string.IsNullOrEmpty(strAccount))
			{
				return;//local system has the right
			}
			// A .\ prefix stands for the local machine, so .\svc becomes MACHINE\svc, keeping the
			// backslash, before the right is looked up.
			if (strAccount.StartsWith(@".\"))
			{
				strAccount = Environment.MachineName + strAccount.Substring(1);				
			}
			string right = "SeServiceLogonRight";
			NetPolicyClass netpolicy = new NetPolicyClass();
			using(new ComDisposer(netpolicy))
			{
				// AddAccountRight is called only when the query reports that the account lacks the
				// right, so a repeated call for the same account skips it.
				if (false == netpolicy.QueryAccountRight(null, strAccount, right))
				{
					 netpolicy.AddAccountRight(null, strAccount, right);
				}
			}			
		}
	}
}
