// Stands in for System.ServiceProcess.ServiceController, which Mono does not implement on this
// system: the services of this machine, as the service control manager of advapi32 (the
// stand-in in stubs/native) knows them, found, started, stopped and waited for through it.
// Each call asks the service control manager, so Refresh has nothing to do.
using System.ComponentModel;
using System.Threading;
using System.Runtime.InteropServices;

namespace System.ServiceProcess
{
    public enum ServiceControllerStatus
    {
        Stopped = 1,
        StartPending = 2,
        StopPending = 3,
        Running = 4,
        ContinuePending = 5,
        PausePending = 6,
        Paused = 7
    }

    public class TimeoutException : SystemException
    {
        public TimeoutException(string strMessage) : base(strMessage) { }
    }

    public class ServiceController : Component
    {
        [StructLayout(LayoutKind.Sequential)]
        private struct SERVICE_STATUS
        {
            public int dwServiceType, dwCurrentState, dwControlsAccepted, dwWin32ExitCode, dwServiceSpecificExitCode, dwCheckPoint, dwWaitHint;
        }

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern IntPtr OpenSCManager(string lpMachineName, string lpDatabaseName, int dwDesiredAccess);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern IntPtr OpenService(IntPtr hSCManager, string lpServiceName, int dwDesiredAccess);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool EnumServicesStatus(IntPtr hSCManager, int dwServiceType, int dwServiceState, IntPtr lpServices, int cbBufSize, out int pcbBytesNeeded, out int lpServicesReturned, ref int lpResumeHandle);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool QueryServiceStatus(IntPtr hService, out SERVICE_STATUS lpServiceStatus);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool StartService(IntPtr hService, int dwNumServiceArgs, string[] lpServiceArgVectors);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool ControlService(IntPtr hService, int dwControl, out SERVICE_STATUS lpServiceStatus);

        [DllImport("advapi32.dll")]
        private static extern bool CloseServiceHandle(IntPtr hSCObject);

        private const int SERVICE_WIN32 = 0x30, SERVICE_STATE_ALL = 3, SERVICE_CONTROL_STOP = 1, SC_MANAGER_ENUMERATE_SERVICE = 4, SERVICE_ACCEPT_STOP = 1;
        private const int SERVICE_QUERY_STATUS = 4, SERVICE_START = 0x10, SERVICE_STOP = 0x20;

        /// <summary>
        /// The framework's class has public constructors that take a service name; here a
        /// controller comes only from GetServices.
        /// </summary>
        private ServiceController(string strServiceName, string strDisplayName)
        {
            ServiceName = strServiceName;
            DisplayName = strDisplayName;
        }

        /// <summary>
        /// ServiceName and DisplayName are read-only here, while the framework's class lets a
        /// caller set either one to point the controller at another service.
        /// </summary>
        public string ServiceName { get; private set; }

        public string DisplayName { get; private set; }

        public ServiceControllerStatus Status
        {
            get
            {
                SERVICE_STATUS oStatus = new SERVICE_STATUS();
                Call(SERVICE_QUERY_STATUS, h => QueryServiceStatus(h, out oStatus));
                return (ServiceControllerStatus)oStatus.dwCurrentState;
            }
        }

        public bool CanStop
        {
            get
            {
                SERVICE_STATUS oStatus = new SERVICE_STATUS();
                Call(SERVICE_QUERY_STATUS, h => QueryServiceStatus(h, out oStatus));
                return (oStatus.dwControlsAccepted & SERVICE_ACCEPT_STOP) != 0;
            }
        }

        public void Refresh()
        {
        }

        public void WaitForStatus(ServiceControllerStatus eDesiredStatus, TimeSpan oTimeout)
        {
            for (DateTime dtmEnd = DateTime.Now + oTimeout; Status != eDesiredStatus; Thread.Sleep(250))
            {
                if (DateTime.Now > dtmEnd)
                    throw new TimeoutException("Time out has expired and the operation has not been completed.");
            }
        }

        /// <summary>
        /// The framework's GetServices throws InvalidOperationException when the service control
        /// manager cannot be opened; this one does not check the handle it gets and goes on with
        /// it.
        /// </summary>
        public static ServiceController[] GetServices()
        {
            IntPtr hManager = OpenSCManager(null, null, SC_MANAGER_ENUMERATE_SERVICE);
            IntPtr pBuffer = IntPtr.Zero;
            try
            {
                int nNeeded, nCount, nResume = 0;
                EnumServicesStatus(hManager, SERVICE_WIN32, SERVICE_STATE_ALL, IntPtr.Zero, 0, out nNeeded, out nCount, ref nResume);
                pBuffer = Marshal.AllocHGlobal(nNeeded);
                if (!EnumServicesStatus(hManager, SERVICE_WIN32, SERVICE_STATE_ALL, pBuffer, nNeeded, out nNeeded, out nCount, ref nResume))
                    throw new Win32Exception();
                // Each entry: the service's name, its display name, then its SERVICE_STATUS.
                int nEntry = 2 * IntPtr.Size + Marshal.SizeOf(typeof(SERVICE_STATUS));
                nEntry = (nEntry + IntPtr.Size - 1) / IntPtr.Size * IntPtr.Size;
                ServiceController[] aoServices = new ServiceController[nCount];
                for (int i = 0; i < nCount; i++)
                {
                    IntPtr pEntry = pBuffer + i * nEntry;
                    aoServices[i] = new ServiceController(Marshal.PtrToStringAnsi(Marshal.ReadIntPtr(pEntry)),
                        Marshal.PtrToStringAnsi(Marshal.ReadIntPtr(pEntry, IntPtr.Size)));
                }
                return aoServices;
            }
            finally
            {
                Marshal.FreeHGlobal(pBuffer);
                CloseServiceHandle(hManager);
            }
        }

        public void Start()
        {
            Call(SERVICE_START, h => StartService(h, 0, null));
        }

        /// <summary>
        /// The framework's Stop first stops each running service that depends on this one; here
        /// only this service gets the stop control, and, as in the framework's class, the call
        /// returns without waiting for the service to stop.
        /// </summary>
        public void Stop()
        {
            SERVICE_STATUS oStatus;
            Call(SERVICE_STOP, h => ControlService(h, SERVICE_CONTROL_STOP, out oStatus));
        }

        // Opens the service, runs the call, closes it; a failure throws as ServiceController does.
        private void Call(int nAccess, Func<IntPtr, bool> fnCall)
        {
            IntPtr hManager = OpenSCManager(null, null, 0);
            IntPtr hService = OpenService(hManager, ServiceName, nAccess);
            try
            {
                if (hService == IntPtr.Zero || !fnCall(hService))
                {
                    Win32Exception oError = new Win32Exception();
                    throw new InvalidOperationException(ServiceName + ": " + oError.Message, oError);
                }
            }
            finally
            {
                if (hService != IntPtr.Zero)
                    CloseServiceHandle(hService);
                CloseServiceHandle(hManager);
            }
        }
    }
}
