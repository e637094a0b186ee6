/*
 * Finds running processes that have a target executable, DLL or OCX loaded, and stops them.
 * Services are stopped or switched to manual start, and interactive applications are asked to
 * close. Later it restarts those services and writes back their original start types.
 * InitializeFromCommandLineArgs or the public properties set the option flags and the target
 * paths, and DoWork then runs one pass: it clears the cached snapshots, reloads the list saved by
 * an earlier run, scans the processes, and then either reports how many are in use or stops them.
 * A stop pass is retried once and rolled back if it still fails, and a restart can wait on named
 * global events. After each stop step, m_oProcesses is written to an XML file in the common
 * application data folder, so that a later run with the restart switches can undo what an earlier
 * run did.
 */
using System;
using System.ServiceProcess;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Security;
using System.Security.AccessControl;
using System.Security.Permissions;
using System.Security.Principal;
using System.Diagnostics;
using System.Xml;
using System.Xml.Serialization;
using System.Threading;
using Microsoft.Win32;
using System.Management;
using KCRestartProcessManager.Properties;

namespace KCRestartProcessManager
{
    /// <summary>
    /// One instance holds the option flags, cached snapshots of services and system processes, and
    /// the list of affected processes. DoWork can be called more than once because ResetWork drops
    /// the snapshots and starts a fresh list each time.
    /// </summary>
    public class ProcessManager
    {
        #region Constants
        /// <summary>
        /// The names sit in the Global namespace so a process in any session can open and signal
        /// them. A signal on the first event lets a delayed restart go ahead, and a signal on the
        /// second skips it.
        /// </summary>
        const string cm_strSetDelayRestartEventName = @"Global\GaltarixCaptureRestartUtilitySet";
        const string cm_strCancelDelayRestartEventName = @"Global\GaltarixCaptureRestartUtilityCancel";

        /// <summary>
        /// These switch names are matched case-insensitively after stripping a single leading "/"
        /// or "-".
        /// </summary>
        const string cm_STOPALL = "StopAll";
        const string cm_STOP_SERVICES = "StopServices";
        const string cm_STOP_INTERACTIVE = "StopInteractive";
        const string cm_MANUAL = "Manual";
        const string cm_RESTART = "Restart";
        const string cm_DELAY_RESTART = "DelayRestart";
        const string cm_SILENT = "Silent";
        const string cm_DEPLOYMENT_STOP = "DeploymentStop";
        /// <summary>
        /// Target and ErrorLog take a value after a colon, written either in the same argument or
        /// as the next argument.
        /// </summary>
        const string cm_TARGET = "Target";
        const string cm_RESTARTCAPSVC = "RestartCaptureService";
        const string cm_STOPCAPSVC = "StopCaptureService";
        const string cm_INUSE = "InUse";
        const string cm_ERRORLOG = "ErrorLog";

        //state.
        const int cm_AUTOMATIC_START = 2;
        /// <summary>
        /// These are values of a service's registry "Start" value (2 automatic, 3 manual, 4
        /// disabled), and ModifyServiceStartType writes only these three.
        /// </summary>
        const int cm_MANUAL_START = 3;
        const int cm_DISABLED_START = 4;

        /// <summary>
        /// The save file holds the serialized ProcessInfoList. The log file name gets a "_MMyyyy"
        /// suffix, so there is one log file per month.
        /// </summary>
        const string cm_strSaveFileName = "KCRestart.xml";
        const string cm_strLogFileName = "KCRestart";
        /// <summary>
        /// A service with this name is stopped after every other service in a pass and restarted
        /// before the others.
        /// </summary>
        const string cm_strKCServiceName = "Ascent Capture Service";
        /// <summary>
        /// This file is created in the registry LocalPath folder just before a process whose main
        /// module is ACIRsa.exe is stopped.
        /// </summary>
        const string cm_strRSAStopFile = "RSAShutD.txt";
        #endregion

        #region Member Variables
        /// <summary>
        /// These are registered thread-pool waits on the two named events. Their callbacks set
        /// flags that RestartServices polls.
        /// </summary>
        System.Threading.RegisteredWaitHandle m_oWaitSetDelayRestartHandle=null;
        bool m_bSetDelayRestartSignaled = false;
        System.Threading.RegisteredWaitHandle m_oWaitCancelDelayRestartHandle = null;
        bool m_bCancelDelayRestartSignaled = false;
        /// <summary>
        /// Set by either wait callback, and it is what ends the 100 ms sleep loop in
        /// RestartServices.
        /// </summary>
        bool m_bWaitHandleSignaled;
        /// <summary>
        /// Holds full paths of target files, compared case-insensitively with each process's main
        /// module path and loaded module paths.
        /// </summary>
        List<string> m_oTargetFiles = new List<string>();
        /// <summary>
        /// Holds processes found in this run plus service entries restored from the save file. It
        /// is serialized after each stop step so a later run can restore them.
        /// </summary>
        ProcessInfoList m_oProcesses;
        /// <summary>
        /// Service and process snapshots are fetched lazily on first use and disposed by ResetWork.
        /// </summary>
        ServiceController[] m_oServices;
        Process[]  m_oSystemProcesses;
        Process m_oCurrentProcess;
        bool m_bSetToManualStart = false;
        bool m_bDoStopServices = false;
        bool m_bDoStopInteractiveApps = false;
        bool m_bDoRestartServices = false;
        bool m_bDoDeploymentStop = false;
        bool m_bEnableLogging = true;
        bool m_bConsoleLogging = true;
        bool m_bDoStopCaptureService = false;
        bool m_bDoRestartCaptureService = false;
        bool m_bDoInUseCheck = false;
        bool m_bDelayRestart = false;
        /// <summary>
        /// Set when any service stop or window close fails during a StopProcesses pass, or when the
        /// pass throws. It drives the single retry and the rollback in DoWork.
        /// </summary>
        bool m_bAStopAttemptFailed = false;
        /// <summary>
        /// Set from the second StopProcesses call onward. Only then are the names of items that
        /// still fail to stop written to the secondary logger.
        /// </summary>
        bool m_bSecondStopAttempt = false;
        Logger m_oLogger = new Logger();
        /// <summary>
        /// The secondary logger is enabled only by the ErrorLog switch. It receives names of in-use
        /// processes and of items that failed on the second attempt.
        /// </summary>
        Logger m_oSecondaryLogger = new Logger();
        string strErrorLogPath = string.Empty;
        #endregion

        #region public methods
        /// <summary>
        /// Walks the arguments in order, and arguments without a "/" or "-" prefix and unknown
        /// switches are ignored. For "/Target:C:\App" the first colon is at index 6, so the operand
        /// is "Target" and the parameter is "C:\App", keeping its own colon. For "/Target:"
        /// followed by "C:\App", the next argument is consumed as the parameter.
        /// </summary>
        public void InitializeFromCommandLineArgs(string[] args)
        {
            for (int i = 0; i < args.Length; ++i)
            {
                string strArg = args[i];
                if (strArg.StartsWith("/") || strArg.StartsWith("-"))
                {
                    string strCommand = strArg.Substring(1);
                    if (String.Compare(strCommand, cm_STOP_SERVICES, 
                        StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoStopServices = true;
                    }
                    else if (String.Compare(strCommand, cm_STOP_INTERACTIVE,
                        StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoStopInteractiveApps = true;
                    }
                    else if (String.Compare(strCommand, cm_STOPALL,
                        StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        // StopAll is shorthand for both StopServices and StopInteractive.
                        m_bDoStopServices = true;
                        m_bDoStopInteractiveApps = true;
                    }
                    else if (String.Compare(strCommand, cm_MANUAL,
                        StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bSetToManualStart = true;
                    }
                    else if (String.Compare(strCommand, cm_RESTART,
                        StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoRestartServices = true;
                    }
                    else if ( String.Compare(strCommand, cm_DELAY_RESTART, 
                        StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        // DelayRestart implies Restart and makes RestartServices wait for one of
                        // the named events first.
                        m_bDoRestartServices = true;
                        m_bDelayRestart = true;
                    }
                    else if (String.Compare(strCommand, cm_SILENT,
                        StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bConsoleLogging = false;
                    }
                    else if (String.Compare(strCommand, cm_DEPLOYMENT_STOP,
                        StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoDeploymentStop = true;
                    }
                    else if (String.Compare(strCommand, cm_STOPCAPSVC,
                        StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoStopCaptureService = true;
                    }
                    else if (String.Compare(strCommand, cm_RESTARTCAPSVC,
                        StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoRestartCaptureService = true;
                    }
                    else if (String.Compare(strCommand, cm_INUSE,
                        StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        m_bDoInUseCheck = true;
                    }
                    else
                    {
                        // Only a colon after at least one character counts, so an argument like
                        // "/:x" is ignored.
                        int nColonPosition = strCommand.IndexOf(":");
                        if (nColonPosition > 0)
                        {
                            string strParameter = null;
                            string strOperand = strCommand.Substring(0, nColonPosition);
                            if (strCommand.Length > nColonPosition + 1)
                            {
                                strParameter = strCommand.Substring(nColonPosition + 
                                    1);
                            }
                            else
                            {
                                // Advancing i here makes the outer loop skip the consumed
                                // argument. If the switch was last, the parameter stays null.
                                ++i;
                                if (i < args.Length)
                                {
                                    strParameter = args[i];
                                }
                            }
                            if (String.Compare(strOperand, cm_TARGET, 
                                StringComparison.OrdinalIgnoreCase) == 0)
                            {
                                // A missing or empty Target value is dropped. A path that does not
                                // exist is dropped inside AddTargetFileOrFolder.
                                if (!String.IsNullOrEmpty(strParameter))
                                {
                                    AddTargetFileOrFolder(strParameter);
                                }
                            }
                            else if (String.Compare(strOperand, cm_ERRORLOG,
                                StringComparison.OrdinalIgnoreCase) == 0)
                            {
                                // The value is passed through as-is, so it can be null when
                                // ErrorLog is the last argument with nothing after the colon.
                                m_oSecondaryLogger.EnableLogging(strParameter, false, false);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns 0 on success. It returns 1 when an in-use check finds any matching process, when
        /// a stop still fails after the retry, or when any exception escapes. Both loggers are
        /// closed in the finally block whatever the outcome.
        /// </summary>
        public int DoWork()
        {
            int nReturnStatus = 0;
            try
            {
                // This must run first so the process and service snapshots are taken fresh and
                // m_oProcesses starts empty before entries are restored and found.
                ResetWork();

                // An in-use check skips the saved list, so its count covers only processes
                // currently running with a target loaded.
                if( !m_bDoInUseCheck )
                {
                    RestoreProcessList();
                }

                if (EnableLogging == true)
                {
                    m_oLogger.EnableLogging(GetLogFilePath(), EnableConsoleLogging, true);
                }

                if (DoAnyStopWork() == true)
                {
                    // Without any Target switch, the registry ExePath value is used. If that value
                    // is empty or missing, no targets are added and no process can match.
                    if (m_oTargetFiles.Count == 0)
                    {
                        AddTargetFileOrFolder(this.GetDefaultTarget());
                    }
                    FindProcesses();
                    if (m_bDoInUseCheck == true)
                    {
                        // For example, three matching processes log a count of 3 and return 1, and
                        // no matches returns 0. No stop or restart is done in this mode.
                        nReturnStatus = m_oProcesses.Items.Count > 0 ? 1 : 0;
                        m_oLogger.WriteLine(string.Format(Resources.IDS_InUse,
                            m_oProcesses.Items.Count));
                        if (m_oProcesses.Items.Count > 0)
                        {
                            m_oLogger.WriteLine("==========");
                            foreach (ProcessInfo oProcInfo in m_oProcesses.Items)
                            {
                                // The primary log gets each process's full main-module path. The
                                // secondary log gets the service display name, or else the window
                                // title, falling back to the process name.
                                m_oLogger.WriteLine(oProcInfo.GetProcess().MainModule.FileName);
                                if (oProcInfo.GetService() != null)
                                {
                                    m_oSecondaryLogger.WriteLine(oProcInfo.GetService().DisplayName);
                                }
                                else
                                {
                                    Process oProcess = oProcInfo.GetProcess();
                                    string strDisplayName = oProcess.MainWindowTitle;
                                    if (string.IsNullOrEmpty(strDisplayName))
                                    {
                                        strDisplayName = oProcess.ProcessName;
                                    }
                                    m_oSecondaryLogger.WriteLine(strDisplayName);
                                }
                            }
                            m_oLogger.WriteLine("==========");
                        }
                    }
                    else
                    {
                        // In deployment-stop mode, this rewrites the stop and manual flags based
                        // on what was found before any stop is attempted.
                        CheckForNonServices();
                        StopProcesses();
                        // StopProcesses sets m_bSecondStopAttempt when it starts with the failure
                        // flag already set, so this second call logs persistent failures to the
                        // secondary logger.
                        if (m_bAStopAttemptFailed == true)
                        {
                            // try again..
                            StopProcesses();
                        }
                        // If the second pass also failed, everything recorded as stopped or
                        // modified is restarted and restored. The result of 1 then blocks the
                        // normal restart below.
                        if (m_bAStopAttemptFailed == true)
                        {
                            // service stop failed
                            nReturnStatus = 1;
                            m_oLogger.WriteLine(Resources.IDS_RollbackStarting);
                            RestartServices();
                        }
                    }
                }
                // Restart runs only outside in-use mode and only when no failure occurred. A
                // failed stop has already run RestartServices as a rollback.
                if (m_bDoInUseCheck == false )
                {
                    if (m_bDoRestartServices || m_bDoRestartCaptureService )
                    {
                        if (nReturnStatus == 0)
                        {
                            RestartServices();
                        }
                    }
                }
            }
            catch (System.Exception oEx)
            {
                nReturnStatus = 1;
                m_oLogger.WriteLine(string.Format(Resources.IDS_Exception,
                    oEx.ToString()));
            }
            finally
            {
                m_oLogger.WriteLine(string.Format(Resources.IDS_WorkCompleted,
                    nReturnStatus));
                m_oLogger.CloseLogging();
                m_oSecondaryLogger.CloseLogging();
            }
            return nReturnStatus;
        }

        public void LogMessage(string strMsg )
        {
            m_oLogger.WriteLine(strMsg);
        }

        /// <summary>
        /// A folder adds its top-level EXE, DLL and OCX files, and a file is added singly. A path
        /// that is neither is silently ignored.
        /// </summary>
        public void AddTargetFileOrFolder(string strTargetPath)
        {
            if (!String.IsNullOrEmpty(strTargetPath))
            {
                if (Directory.Exists(strTargetPath))
                {
                    AddTargetFolder(strTargetPath);
                }
                else if (File.Exists(strTargetPath))
                {
                    AddTargetFile(strTargetPath);
                }
            }
        }

        public void ClearTargets()
        {
            m_oTargetFiles.Clear();
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// These properties mirror the command-line switches. They can be set instead of, or after,
        /// InitializeFromCommandLineArgs, and must be set before DoWork.
        /// </summary>
        public bool SetServicesToManual
        {
            get { return m_bSetToManualStart; }
            set { m_bSetToManualStart = value; }
        }

        public bool DoStopServices
        {
            get { return m_bDoStopServices; }
            set { m_bDoStopServices = value; }
        }

        public bool DoStopInteractiveApps
        {
            get { return m_bDoStopInteractiveApps; }
            set { m_bDoStopInteractiveApps = value; }
        }

        public bool DoRestartServices
        {
            get { return m_bDoRestartServices; }
            set { m_bDoRestartServices = value; }
        }

        public bool DoDeploymentStop
        {
            get { return m_bDoDeploymentStop; }
            set { m_bDoDeploymentStop = value; }
        }

        public bool DoInUseCheck
        {
            get { return m_bDoInUseCheck; }
            set { m_bDoInUseCheck = value; }
        }

        /// <summary>
        /// When true (the default), DoWork opens the monthly log file in the application data
        /// folder, echoing to the console unless EnableConsoleLogging is false.
        /// </summary>
        public bool EnableLogging
        {
            get { return m_bEnableLogging; }
            set { m_bEnableLogging = value; }
        }

        public bool EnableConsoleLogging
        {
            get { return m_bConsoleLogging; }
            set { m_bConsoleLogging = value; }
        }

        public bool DoStopCaptureService
        {
            get { return m_bDoStopCaptureService; }
            set { m_bDoStopCaptureService = value; }
        }

        public bool DoRestartCaptureService
        {
            get { return m_bDoRestartCaptureService; }
            set { m_bDoRestartCaptureService = value; }
        }
        #endregion

        #region Private methods
        /// <summary>
        /// This property is write-only, and assigning any value, including false, turns both stop
        /// flags on.
        /// </summary>
        bool DoStopAll
        {
            set
            {
                m_bDoStopServices = true;
                m_bDoStopInteractiveApps = true;
            }
        }

        /// <summary>
        /// Matches each running process by its main-module file path first. Only if that does not
        /// match does it scan every loaded module, and a process is added at most once. Processes
        /// whose modules cannot be read are skipped. The list is saved at the end, which
        /// SaveProcessList skips in in-use mode.
        /// </summary>
        void FindProcesses()
        {
            string strModuleFileName = null;
            string strModuleName = null;
            string strProcessFileName = null;

            int nIndex;

            // The snapshot is taken once per DoWork. ResetWork disposes it and sets it back to
            // null.
            if (null == m_oSystemProcesses)
            {
                m_oSystemProcesses = System.Diagnostics.Process.GetProcesses();
            }

            foreach (System.Diagnostics.Process proc in m_oSystemProcesses)
            {
                strModuleFileName = null;
                strProcessFileName = null;
                try
                {
                    strModuleFileName = proc.MainModule.ModuleName;
                }
                catch (System.Exception oEx)
                {
                    // InvalidOperationException and Win32Exception both derive from
                    // SystemException, so every SystemException (an exited process, access denied)
                    // is swallowed and leaves the name null. Only other exceptions propagate.
                    if (!(oEx is System.InvalidOperationException) &&
                        !(oEx is System.SystemException) &&
                        !(oEx is System.ComponentModel.Win32Exception))
                    {
                        throw;
                    }
                }
                // A process without a readable main module name is skipped entirely, including its
                // module scan.
                if (!String.IsNullOrEmpty(strModuleFileName))
                {
                    // nIndex stays -1 when the file name cannot be read, so the module scan below
                    // still runs.
                    nIndex = -1;
                    try
                    {
                        strProcessFileName = proc.MainModule.FileName;
                    }
                    catch (System.Exception oEx)
                    {
                        if (!(oEx is System.InvalidOperationException) &&
                            !(oEx is System.SystemException) &&
                            !(oEx is System.ComponentModel.Win32Exception))
                        {
                            throw;
                        }
                    }
                    if (!String.IsNullOrEmpty(strProcessFileName))
                    {
                        nIndex = m_oTargetFiles.FindIndex(delegate(string s)
                        {
                            return 0 == String.Compare(s, strProcessFileName,
                                StringComparison.OrdinalIgnoreCase);
                        });
                        if (nIndex >= 0)
                        {
                            AddProcess(proc);
                        }
                    }
                    if (nIndex < 0)
                    {
                        ProcessModuleCollection modules = null;
                        string[] astrMaps = null;
                        try
                        {
                            modules = proc.Modules;
                            // If reading the maps file fails, modules is already assigned and
                            // astrMaps stays null, so GetModuleFileName falls back to each
                            // module's own FileName.
                            astrMaps = File.ReadAllLines("/proc/" + proc.Id + "/maps");
                        }
                        catch (System.Exception oEx)
                        {
                            if (!(oEx is System.InvalidOperationException) &&
                                !(oEx is System.SystemException) &&
                                !(oEx is System.ComponentModel.Win32Exception))
                            {
                                throw;
                            }
                        }
                        if (modules != null)
                        {
                            foreach (ProcessModule module in modules)
                            {
                                strModuleName = GetModuleFileName(module, astrMaps);
                                if (!String.IsNullOrEmpty(strModuleName))
                                {
                                    nIndex = m_oTargetFiles.FindIndex(delegate(string s)
                                    {
                                        return 0 == String.Compare(s, strModuleName,
                                            StringComparison.OrdinalIgnoreCase);
                                    });
                                    if (nIndex >= 0)
                                    {
                                        AddProcess(proc);
                                        // Stops at the first matching module so the process is
                                        // added only once.
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            SaveProcessList();
        }

        // Mono names every module of another process by the process's own file (mono's, for a
        // mono program); the file mapped at the module's address in /proc/<pid>/maps is its own.
        static string GetModuleFileName(ProcessModule module, string[] astrMaps)
        {
            // Builds the maps-line prefix from the base address in lowercase hex, padded to at
            // least eight digits. A base of 0x400000 gives "00400000-". A maps line
            // "00400000-00452000 r-xp 00000000 08:02 1234 /usr/lib/a.dll" then yields
            // "/usr/lib/a.dll", taken from the first "/". Lines with no "/", such as anonymous
            // mappings, never match.
            string strStart = module.BaseAddress.ToString("x8") + "-";
            string strLine = astrMaps == null ? null : Array.Find(astrMaps, s => s.StartsWith(strStart, StringComparison.Ordinal) && s.Contains("/"));
            return strLine == null ? module.FileName : strLine.Substring(strLine.IndexOf('/'));
        }

        /// <summary>
        /// Makes one stop pass over m_oProcesses. The failure flag is cleared at the start of each
        /// pass, and a pass that begins with it set is marked as the second attempt. The list is
        /// saved after every item, so an interruption still leaves a record for a later restart.
        /// Any exception marks the pass as failed instead of propagating.
        /// </summary>
        void StopProcesses()
        {
            try
            {
                if (m_bAStopAttemptFailed == true)
                {
                    m_bSecondStopAttempt = true;
                }
                m_bAStopAttemptFailed = false;

                if (m_oProcesses != null)
                {
                    // we need to stop the the ASCent Capture process last/if it is there.
                    ProcessInfo oCapProcInfo = null;
                    foreach (ProcessInfo oProcInfo in m_oProcesses.Items)
                    {
                        // RSAStopProcessed handles the ACIRsa.exe process itself and returns true
                        // only if it stopped it. Otherwise the item still takes the normal stop
                        // path.
                        if (RSAStopProcessed(oProcInfo) == false)
                        {
                            if (oProcInfo.IsService == true && oProcInfo.GetService() != null)
                            {
                                // Only the first item matching the deferred service name is held
                                // back, and any further match is stopped in the loop like other
                                // services.
                                if (null == oCapProcInfo && String.Compare(cm_strKCServiceName,
                                    oProcInfo.GetService().ServiceName, StringComparison.OrdinalIgnoreCase) == 0)
                                {
                                    oCapProcInfo = oProcInfo;
                                }
                                else
                                {
                                    StopProcessInfoService(oProcInfo);
                                }
                            }
                            else if (this.m_bDoStopInteractiveApps == true)
                            {
                                StopInteractiveApplication(oProcInfo);
                            }
                        }
                        SaveProcessList();
                    }
                    // The deferred service is stopped only if nothing else failed in this pass and
                    // a service stop switch is on, so it keeps running whenever another stop has
                    // failed.
                    if (oCapProcInfo != null && m_bAStopAttemptFailed == false)
                    {
                        if (m_bDoStopCaptureService || m_bDoStopServices)
                        {
                            StopProcessInfoService(oCapProcInfo);
                            SaveProcessList();
                        }
                    }
                }
            }
            catch (System.Exception)
            {
                m_bAStopAttemptFailed = true;
            }
        }

        /// <summary>
        /// Stopping needs a service-stop switch, while switching to manual start depends only on
        /// the Manual flag. So a service can be set to manual without being stopped, as deployment
        /// mode does when non-service processes are found. ServiceStopped and StopAttemptFailed are
        /// recorded on the item for the later restart and the saved list.
        /// </summary>
        void StopProcessInfoService(ProcessInfo oProcInfo)
        {
            ServiceController oService = oProcInfo.GetService();
            if (oService != null)
            {
                if (this.m_bDoStopServices || m_bDoStopCaptureService)
                {
                    if (StopService(oService) == true)
                    {
                        oProcInfo.ServiceStopped = true;
                        m_oLogger.WriteLine(String.Format(Resources.IDS_StoppedService, oService.ServiceName));
                    }
                    else
                    {
                        oProcInfo.StopAttemptFailed = true;
                        m_bAStopAttemptFailed = true;
                        m_oLogger.WriteLine(String.Format(Resources.IDS_StopServiceFailed, oService.ServiceName));
                        if (m_bSecondStopAttempt)
                        {
                            m_oSecondaryLogger.WriteLine(oService.ServiceName);
                        }
                    }
                }
                // This runs regardless of the stop result. RestartService later writes
                // ServiceStartType, read when the process was added, back to the registry.
                if (m_bSetToManualStart)
                {
                    ModifyServiceStartType(oService, cm_MANUAL_START);
                    oProcInfo.ServiceStartTypeModified = true;
                    m_oLogger.WriteLine(String.Format(Resources.IDS_StartTypeToManual, oService.ServiceName));
                }
            }
        }

        /// <summary>
        /// Asks the main window to close and waits up to 30 s (30 * 1000 ms) for the process to
        /// exit. A process that has already exited counts as stopped. A timeout marks the item and
        /// the pass as failed. Swallowed SystemExceptions, such as a process that is gone or access
        /// denied, do not mark a failure.
        /// </summary>
        void StopInteractiveApplication(ProcessInfo oProcInfo)
        {
            if (m_bDoStopInteractiveApps && oProcInfo.IsService == false)
            {
                Process oProcess = oProcInfo.GetProcess();
                try
                {
                    bool bHasExited = oProcess.HasExited;
                    if (bHasExited == true)
                    {
                        oProcInfo.ApplicationStopped = true;
                        m_oLogger.WriteLine(String.Format(Resources.IDS_ClosedWindow, oProcInfo.ProcessName));
                    }
                    else
                    {
                        IntPtr handle = oProcess.MainWindowHandle;
                        oProcess.CloseMainWindow();
                        // WaitForExit returns true if the process exited within the timeout, and
                        // false if the timeout elapsed.
                        bool bExitOrTimedOut = oProcess.WaitForExit(30 * 1000);
                        if (bExitOrTimedOut == true)
                        {
                            oProcInfo.ApplicationStopped = true;
                            m_oLogger.WriteLine(String.Format(Resources.IDS_ClosedWindow, oProcInfo.ProcessName));
                        }
                        else
                        {
                            // window close timed out ....
                            oProcInfo.StopAttemptFailed = true;
                            m_oLogger.WriteLine(String.Format(Resources.IDS_CloseWindowFailed, oProcInfo.ProcessName));
                            m_bAStopAttemptFailed = true;
                            if (m_bSecondStopAttempt)
                            {
                                Process oProc = oProcInfo.GetProcess();
                                string strDisplayName = oProc.MainWindowTitle;
                                if (string.IsNullOrEmpty(strDisplayName))
                                {
                                    strDisplayName = oProc.ProcessName;
                                }
                                m_oSecondaryLogger.WriteLine(strDisplayName);
                            }
                        }
                    }
                }
                catch (System.Exception oEx)
                {
                    if (!(oEx is System.InvalidOperationException) &&
                        !(oEx is System.SystemException) &&
                        !(oEx is System.ComponentModel.Win32Exception))
                    {
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// With DelayRestart, both named events are registered and the thread polls every 100 ms
        /// until either callback fires. A cancel skips every restart and leaves the save file in
        /// place. Otherwise the deferred service is restarted first, then, under Restart, every
        /// service item, including entries restored from an earlier run's save file.
        /// </summary>
        void RestartServices()
        {
            bool bRestartWithDelay = true;
            if (m_bDelayRestart)
            {
                m_bWaitHandleSignaled = false;
                m_bSetDelayRestartSignaled = false;
                m_bCancelDelayRestartSignaled = false;
                m_oWaitSetDelayRestartHandle = CreateEvent(cm_strSetDelayRestartEventName,
                    WaitSetDelayRestartServices);
                m_oWaitCancelDelayRestartHandle = CreateEvent(cm_strCancelDelayRestartEventName,
                    WaitCancelDelayRestartServices);
                while (!m_bWaitHandleSignaled)
                {
                    System.Threading.Thread.Sleep(100);
                }
                if (m_bCancelDelayRestartSignaled)
                {
                    bRestartWithDelay = false;
                }
            }
            if (bRestartWithDelay)
            {
                RestartMainKCService();
                if (m_bDoRestartServices)
                {
                    // The deferred service is met again here. StartService only starts a service
                    // in the Stopped state, so one already started is not started twice, but its
                    // start type is written again.
                    foreach (ProcessInfo oProcInfo in m_oProcesses.Items)
                    {
                        if (oProcInfo.IsService == true)
                        {
                            ServiceController oService = GetProcessService(oProcInfo, true);
                            RestartService(oProcInfo, oService);
                        }
                    }
                    // The save file is moved aside only under Restart. With only
                    // RestartCaptureService, the other entries stay saved for a later run.
                    this.RemoveSavedProcessList();
                }
            }
        }

        /// <summary>
        /// Creates or opens a named auto-reset event that grants Everyone full control, so
        /// processes under other accounts can open and set it. The wait has an infinite timeout and
        /// executeOnlyOnce set to true, so each callback fires at most once per registration.
        /// </summary>
        System.Threading.RegisteredWaitHandle CreateEvent(string strEventName,
            WaitOrTimerCallback oEventHandler)
        {
            SecurityIdentifier everyoneIdentifier = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
            EventWaitHandleAccessRule ewhRule = new EventWaitHandleAccessRule(everyoneIdentifier,
                EventWaitHandleRights.FullControl, AccessControlType.Allow);
            EventWaitHandleSecurity ewhSecurity = new EventWaitHandleSecurity();
            ewhSecurity.AddAccessRule(ewhRule);
            bool bEventCreated = false;
            System.Threading.EventWaitHandle oEventWaitHandle = new EventWaitHandle(false,
                EventResetMode.AutoReset, strEventName, out bEventCreated, ewhSecurity);
            System.Threading.RegisteredWaitHandle oWaitHandle =
                System.Threading.ThreadPool.RegisterWaitForSingleObject(
                oEventWaitHandle,
                oEventHandler,
                null,
                Timeout.Infinite,
                true);
            return oWaitHandle;
        }

        /// <summary>
        /// Both callbacks run on a thread-pool thread, and each sets m_bWaitHandleSignaled only
        /// after setting its own flags, which the polling loop in RestartServices reads.
        /// </summary>
        void WaitSetDelayRestartServices(object oState, bool bTimedOut)
        {
            m_bSetDelayRestartSignaled = true;
            m_bCancelDelayRestartSignaled = false;
            m_bWaitHandleSignaled = true;
        }

        void WaitCancelDelayRestartServices(object oState, bool bTimedOut)
        {
            m_bSetDelayRestartSignaled = false;
            m_bCancelDelayRestartSignaled = true;
            m_bWaitHandleSignaled = true;
        }

        /// <summary>
        /// Restarts only the first service item whose controller name equals cm_strKCServiceName,
        /// looked up by the stored service name.
        /// </summary>
        void RestartMainKCService()
        {
            if (m_bDoRestartCaptureService || this.m_bDoRestartServices)
            {
                ServiceController oService;
                foreach (ProcessInfo oProcInfo in m_oProcesses.Items)
                {
                    if (oProcInfo.IsService == true)
                    {
                        oService = GetProcessService(oProcInfo, true);
                        if (oService != null &&
                            String.Compare(cm_strKCServiceName, oService.ServiceName,
                            StringComparison.OrdinalIgnoreCase) == 0)
                        {
                            RestartService(oProcInfo, oService);
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Restores the saved start type first, then starts the service if this tool stopped it, or
        /// if its start type was changed from automatic. For example, a service read as Start=2 and
        /// set to 3 is written back to 2 and started, even if it was never stopped. A saved start
        /// type of 0 is ignored by ModifyServiceStartType.
        /// </summary>
        void RestartService(ProcessInfo oProcInfo, ServiceController oService)
        {
            if (oService != null)
            {
                if (oProcInfo.ServiceStartTypeModified == true)
                {
                    ModifyServiceStartType(oService, oProcInfo.ServiceStartType);
                    m_oLogger.WriteLine(String.Format(Resources.IDS_RestoredStartType,
                        oService.ServiceName));
                }
                if (oProcInfo.ServiceStopped || (oProcInfo.ServiceStartTypeModified &&
                    oProcInfo.ServiceStartType == cm_AUTOMATIC_START))
                {
                    if (StartService(oService) == true)
                    {
                        m_oLogger.WriteLine(String.Format(Resources.IDS_RestartedService,
                            oService.ServiceName));
                    }
                }
            }
        }

        /// <summary>
        /// For ACIRsa.exe, creates the stop file in the LocalPath folder and stops the item through
        /// the normal routines while the file writer is still open, disposing the writer
        /// afterwards. Returns true only if the item ended up stopped. If the file cannot be
        /// created, the exception is logged and false is returned, so the caller stops the item
        /// normally.
        /// </summary>
        bool RSAStopProcessed(ProcessInfo oProcInfo)
        {
            bool bProcessed = false;
            if (String.Compare(oProcInfo.ProcessName, "ACIRsa.exe", StringComparison.OrdinalIgnoreCase) == 0)
            {
                string strFilePath = GetRSAStopFilePath();
                if (!string.IsNullOrEmpty(strFilePath))
                {
                    TextWriter oTextWriter = null;
                    try
                    {
                        oTextWriter = File.CreateText(strFilePath);
                    }
                    catch (System.Exception oEx)
                    {
                        m_oLogger.WriteLine(string.Format(Resources.IDS_Exception, oEx.ToString()));
                    }
                    if (oTextWriter != null)
                    {
                        using (oTextWriter)
                        {
                            if (oProcInfo.IsService == true)
                            {
                                this.StopProcessInfoService(oProcInfo);
                                bProcessed = oProcInfo.ServiceStopped;
                            }
                            else
                            {
                                this.StopInteractiveApplication(oProcInfo);
                                bProcessed = oProcInfo.ApplicationStopped;
                            }
                        }
                    }
                }
            }
            return bProcessed;
        }

        /// <summary>
        /// Overwrites the save file with indented UTF-8 XML of the whole list. It is skipped in
        /// in-use mode so a check never alters the saved state.
        /// </summary>
        void SaveProcessList()
        {
            if (m_bDoInUseCheck == false)
            {
                string strFilePath = GetSaveFilePath();
                XmlSerializer oSerializer = new XmlSerializer(typeof(ProcessInfoList));
                using (Stream oStream = new FileStream(strFilePath, FileMode.Create))
                {
                    using (XmlTextWriter oXmlWriter = new XmlTextWriter(oStream, new UTF8Encoding()))
                    {
                        oXmlWriter.Formatting = Formatting.Indented;
                        oSerializer.Serialize(oXmlWriter, m_oProcesses);
                        oXmlWriter.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Appends only service entries that were stopped or had their start type changed. Those
        /// are the only ones a later restart acts on, and entries for applications are dropped.
        /// </summary>
        void RestoreProcessList()
        {
            if (m_oProcesses == null)
            {
                m_oProcesses = new ProcessInfoList();
            }

            string strFilePath = GetSaveFilePath();
            if (File.Exists(strFilePath))
            {
                XmlSerializer oSerializer = new XmlSerializer(typeof(ProcessInfoList));
                ProcessInfoList oProcessList;
                using (TextReader oTextReader = new StreamReader(strFilePath, new UTF8Encoding()))
                {
                    oProcessList = (ProcessInfoList)oSerializer.Deserialize(oTextReader);
                }
                if (oProcessList != null && oProcessList.Items.Count > 0)
                {
                    foreach (ProcessInfo oProcessInfo in oProcessList.Items)
                    {
                        if (oProcessInfo.IsService == true)
                        {
                            if (oProcessInfo.ServiceStopped || oProcessInfo.ServiceStartTypeModified)
                            {
                                m_oProcesses.Items.Add(oProcessInfo);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// ChangeExtension replaces ".xml", so "KCRestart.xml" is copied to "KCRestart.SAV.xml",
        /// overwriting any earlier backup, before the original is deleted.
        /// </summary>
        void RemoveSavedProcessList()
        {
            string strPath = GetSaveFilePath();
            if (File.Exists(strPath))
            {
                string strExt = "SAV.xml";
                string strBackup = Path.ChangeExtension(strPath, strExt);
                File.Copy(strPath, strBackup, true);
                File.Delete(strPath);
            }
        }

        void AddTargetFolder(string strTargetFolder)
        {
            if (Directory.Exists(strTargetFolder))
            {
                // The extensions in any case, as on Windows (Directory.GetFiles matches case here).
                string[] strAll = Directory.GetFiles(strTargetFolder);
                string[] strFiles = Array.FindAll(strAll, s => s.EndsWith(".OCX", StringComparison.OrdinalIgnoreCase));
                string[] strFiles2 = Array.FindAll(strAll, s => s.EndsWith(".DLL", StringComparison.OrdinalIgnoreCase));
                string[] strFiles3 = Array.FindAll(strAll, s => s.EndsWith(".EXE", StringComparison.OrdinalIgnoreCase));
                if (strFiles3 != null)
                {
                    m_oTargetFiles.AddRange(strFiles3);
                }
                if (strFiles2 != null)
                {
                    m_oTargetFiles.AddRange(strFiles2);
                }
                if (strFiles != null)
                {
                    m_oTargetFiles.AddRange(strFiles);
                }
            }
        }

        void AddTargetFile(string strTargetFile)
        {
            // The duplicate check is case-sensitive, while matching in FindProcesses ignores case.
            if (File.Exists(strTargetFile) && !m_oTargetFiles.Contains(strTargetFile))
            {
                m_oTargetFiles.Add(strTargetFile);
            }
        }

        /// <summary>
        /// Has two modes. With bMatchByServiceName, it finds the controller whose name equals the
        /// item's stored ServiceName, which is used at restart time. Otherwise it queries each
        /// service's ProcessID through WMI and returns the first service hosted by the item's
        /// process, which is used when a process is added. A ProcessID of 0 means the service is
        /// not running, and it is never matched.
        /// </summary>
        ServiceController GetProcessService(ProcessInfo oProcInfo, bool bMatchByServiceName)
        {
            ServiceController oService = null;
            if (null == m_oServices)
            {
                m_oServices = ServiceController.GetServices();
            }
            foreach (ServiceController oTempService in m_oServices)
            {
                if (bMatchByServiceName == true)
                {
                    if (String.Compare(oTempService.ServiceName, oProcInfo.ServiceName,
                        StringComparison.OrdinalIgnoreCase) != 0)
                    {
                        continue;
                    }
                    oService = oTempService;
                    break;
                }
                else
                {
                    // Backslashes and single quotes are escaped so the name is a valid string
                    // inside the WMI object path.
                    string strEscapedName = oTempService.ServiceName.Replace("\\", "\\\\").Replace("'", "\\'");
                    ManagementObject oServiceProcWmi = new ManagementObject("Win32_Service.Name='" + strEscapedName + "'");
                    oServiceProcWmi.Get();
                    uint nProcessId = (uint)oServiceProcWmi["ProcessID"];
                    if (nProcessId > 0 && (long)nProcessId == oProcInfo.ProcessID)
                    {
                        oService = oTempService;
                        break;
                    }
                }
            }
            return oService;
        }

        /// <summary>
        /// Returns true if the service is already stopped or stops within two minutes (TimeSpan(0,
        /// 2, 0)). A service that cannot be stopped, or a timeout, gives false, and the timeout is
        /// logged.
        /// </summary>
        bool StopService(ServiceController oService)
        {
            bool bSuccess = false;
            if (oService != null)
            {
                oService.Refresh();
                if (oService.Status == ServiceControllerStatus.Stopped)
                {
                    bSuccess = true;
                }
                else if (oService.CanStop)
                {
                    oService.Stop();
                    try
                    {
                        oService.WaitForStatus(ServiceControllerStatus.Stopped, new TimeSpan(0, 2, 0));
                        bSuccess = true;
                    }
                    catch (System.ServiceProcess.TimeoutException)
                    {
                        m_oLogger.WriteLine(String.Format(Resources.IDS_ServiceStopTimeout,
                            oService.ServiceName));
                    }
                }
            }
            return bSuccess;
        }

        /// <summary>
        /// Only a service in the Stopped state is started. The result is true once Start has been
        /// issued, even if the 30 s wait for Running times out, which is only logged. A running or
        /// pending service returns false.
        /// </summary>
        bool StartService(ServiceController oService)
        {
            bool bSuccess = false;
            if (oService != null)
            {
                oService.Refresh();
                if (oService.Status == ServiceControllerStatus.Stopped)
                {
                    bSuccess = true;
                    oService.Start();
                    try
                    {
                        oService.WaitForStatus(ServiceControllerStatus.Running,
                            new TimeSpan(0, 0, 30));
                    }
                    catch (System.ServiceProcess.TimeoutException)
                    {
                        m_oLogger.WriteLine(String.Format(Resources.IDS_ServiceStartTimeout,
                            oService.ServiceName));
                    }
                }
            }
            return bSuccess;
        }

        /// <summary>
        /// Reads the "Start" value under HKLM\System\CurrentControlSet\Services\&lt;name&gt;. Any
        /// failure, such as a missing key or a value that is not an int, is swallowed and returns
        /// 0.
        /// </summary>
        int GetServiceStartType(ServiceController oService)
        {
            int nStartType = 0;
            string strKey = @"System\CurrentControlSet\Services\" + oService.ServiceName;
            try
            {
                nStartType = (int)Registry.LocalMachine.OpenSubKey(strKey).GetValue("Start");
            }
            catch (System.Exception)
            {
            }
            return nStartType;
        }

        void ModifyServiceStartType(ServiceController oService, int nStartType)
        {
            // Values other than the three start types, such as the 0 returned when reading fails,
            // leave the registry untouched.
            switch (nStartType)
            {
                case cm_AUTOMATIC_START:
                case cm_DISABLED_START:
                case cm_MANUAL_START:
                    {
                        string subKey = @"System\CurrentControlSet\Services\" + oService.ServiceName;
                        RegistryKey rk = Registry.LocalMachine.OpenSubKey(subKey, true);
                        rk.SetValue("Start", nStartType);
                    }
                    break;
            }
        }

        /// <summary>
        /// In deployment-stop mode, the command-line stop choices are replaced. If any found
        /// process is not a service, nothing is stopped and services are only set to manual start.
        /// Otherwise all found services are stopped and their start types are kept.
        /// </summary>
        void CheckForNonServices()
        {
            if (m_bDoDeploymentStop == true)
            {
                bool bHasAProcess = false;
                foreach (ProcessInfo oProcInfo in m_oProcesses.Items)
                {
                    if (oProcInfo.IsService == false)
                    {
                        bHasAProcess = true;
                        break;
                    }
                }
                if (bHasAProcess)
                {
                    this.m_bSetToManualStart = true;
                    m_bDoStopServices = false;
                    m_bDoStopInteractiveApps = false;
                }
                else
                {
                    m_bDoStopServices = true;
                    m_bSetToManualStart = false;
                    m_bDoStopInteractiveApps = false;
                }
            }
        }

        /// <summary>
        /// Skips this tool's own process. ProcessName is taken from the main module name, such as
        /// "ACIRsa.exe", which RSAStopProcessed compares against. The service start type is read
        /// only when a hosting service is found.
        /// </summary>
        void AddProcess(Process oProcess)
        {
            if (m_oCurrentProcess == null)
            {
                m_oCurrentProcess = Process.GetCurrentProcess();
            }
            if (m_oCurrentProcess.Id != oProcess.Id)
            {
                ProcessInfo oProcInfo = new ProcessInfo();
                oProcInfo.SetProcess(oProcess);
                oProcInfo.ProcessName = oProcess.MainModule.ModuleName;
                ServiceController oService = GetProcessService(oProcInfo, false);
                oProcInfo.SetService(oService);
                if (oService != null)
                {
                    oProcInfo.ServiceStartType = GetServiceStartType(oService);
                }
                m_oProcesses.Items.Add(oProcInfo);
            }
        }

        /// <summary>
        /// Disposes the cached controllers and processes from an earlier DoWork and starts an empty
        /// list. So results of a previous call are dropped, apart from what RestoreProcessList
        /// reloads from disk.
        /// </summary>
        void ResetWork()
        {
            if (m_oServices != null)
            {
                foreach (var oService in m_oServices)
                {
                    oService.Dispose();
                }
                m_oServices = null;
            }
            if( m_oSystemProcesses != null )
            {
                foreach (var oProc in m_oSystemProcesses)
                {
                    oProc.Dispose();
                }
                m_oSystemProcesses = null;
            }
            m_oProcesses = new ProcessInfoList();
        }

        /// <summary>
        /// The in-use check counts as stop work only so that DoWork runs the target scan. DoWork
        /// then branches off before anything is stopped.
        /// </summary>
        bool DoAnyStopWork()
        {
            return m_bDoStopServices || m_bDoStopInteractiveApps ||
                m_bSetToManualStart || m_bDoDeploymentStop || m_bDoStopCaptureService
                || m_bDoInUseCheck;
        }

        string GetSaveFilePath()
        {
            return Path.Combine(GetAppDataFolder(), ProcessManager.cm_strSaveFileName);
        }

        string GetLogFilePath()
        {
            string strFileName = String.Format("{0}_{1}.log",
                ProcessManager.cm_strLogFileName, DateTime.Now.ToString("MMyyyy"));
            return Path.Combine(GetAppDataFolder(), strFileName);
        }

        /// <summary>
        /// Returns the registry ExePath value, which is empty when the key is missing or
        /// unreadable.
        /// </summary>
        string GetDefaultTarget()
        {
            string strValue = GetKCRegValue("ExePath");
            return strValue;
        }

        /// <summary>
        /// An empty or missing LocalPath is returned unchanged, and RSAStopProcessed then skips the
        /// stop file.
        /// </summary>
        string GetRSAStopFilePath()
        {
            string strValue = GetKCRegValue("LocalPath");
            if (!string.IsNullOrEmpty(strValue))
            {
                strValue = Path.Combine(strValue, cm_strRSAStopFile);
            }
            return strValue;
        }

        /// <summary>
        /// Returns an empty string if the key is missing or the value is not a string. A present
        /// key with an absent value returns null, because GetValue gives null and the cast keeps
        /// it.
        /// </summary>
        string GetKCRegValue(string strSubKey)
        {
            string strKey = @"SOFTWARE\Galtarix Image Products\Ascent Capture\3.0";
            string strValue = string.Empty;
            try
            {
                strValue = (string)Registry.LocalMachine.OpenSubKey(strKey).GetValue(strSubKey);
            }
            catch (System.Exception)
            {
            }
            return strValue;
        }

        /// <summary>
        /// The folder is created under the common application data folder on first use, so the save
        /// and log paths always have an existing parent.
        /// </summary>
        string GetAppDataFolder()
        {
            string strAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            string strResult = Path.Combine(strAppDataFolder, "Galtarix\\Capture\\KCRestart");
            if (!Directory.Exists(strResult))
            {
                Directory.CreateDirectory(strResult);
            }
            return strResult;
        }
        #endregion
    }
}
