/*
 * Scans a server customizations folder for customizations that need deploying and deploys them
 * into a local folder. It stops the processes holding their files and restarts them afterwards.
 * DoWork scans only after ValidTimeFileExists has been set true, and then either for the first
 * scan or once m_oNextUpdateCheck has passed; each scan moves the check time forward.
 * Customizations that fail on the first pass are retried after ProcessManager stops the processes
 * using their files, and any still failing are logged as pending reboot. Two named global events
 * tell other processes on the station whether a deployment was left pending.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Threading;
using System.Timers;
using System.Security.Principal;
using System.Security.AccessControl;
using System.Runtime.InteropServices;
using GaltarixCapture.KCEngineHelper;
using Galtarix.GaltarixCapture.ClientServerSharedLib.Logging;
using Galtarix.RENLETEC.Threading;
using System.ServiceProcess;
using KCRestartProcessManager;
using GaltarixCapture.Utility.ErrorReporting;

namespace Galtarix.KCDeploymentService
{
   class DeploymentBackgroundWorker : BackgroundWorker
   {
      #region Member Variables
      /// <summary>
      /// Milliseconds DeployCustomizations sleeps after asking ProcessManager to stop processes,
      /// before its second deployment pass.
      /// </summary>
      private const int cm_nProcessTerminationWait = 5000; //in milliseconds
      /// <summary>
      /// Static, so every instance in the process shares it and no two scans run
      /// CheckForNewDeployments at the same time.
      /// </summary>
      private static object sm_oLockObj = new object();
      /// <summary>
      /// Set in CheckForNewDeployments' finally block, even when the scan throws. Until then,
      /// DoWork scans on every call once the time-file flag is set, and GetCustomizationData
      /// receives true.
      /// </summary>
      private bool m_bHasInitialScanRun = false;
      private DeploymentLogger m_oDeployLog;
      /// <summary>
      /// Stays false until a RestartStoppedProcesses call completes, so DoWork keeps retrying the
      /// restart after a failure.
      /// </summary>
      private bool m_bInitialProcessRestartRun = false;
      /// <summary>
      /// Gates every scan in DoWork; only the ValidTimeFileExists setter changes it.
      /// </summary>
      private bool m_bValidTimeFileExists = false;

      //named event signalers
      private const string cm_strSetEventName = @"Global\GaltarixCustomDeploymentSet";
      /// <summary>
      /// The Global\ prefix puts both events in the machine-wide namespace, so processes in other
      /// sessions open the same objects.
      /// </summary>
      private const string cm_strResetEventName = @"Global\GaltarixCustomDeploymentReset";
      /// <summary>
      /// Set after a run that left a customization pending a reboot; the reset event is set
      /// otherwise. Both are assigned in the constructor.
      /// </summary>
      private EventWaitHandle m_oSetCustomDeploymentEvent = null;
      private EventWaitHandle m_oResetCustomDeploymentEvent = null;

      //Local working variables
      private string m_strServerCustomizations = string.Empty;
      private string m_strLocalCustomizations = string.Empty;
      private string m_strKCBinFolder = string.Empty;
      /// <summary>
      /// Next scheduled scan time. DateTime.MinValue means none is scheduled, and DoWork then scans
      /// only if the initial scan has not run.
      /// </summary>
      internal DateTime m_oNextUpdateCheck = DateTime.MinValue;

      #endregion

      #region Constructors
      /// <summary>
      /// strKCBinPath goes to each Customization and strStationID only to the DeploymentLogger; the
      /// 10-second TimeSpan and normal priority go to the base class.
      /// </summary>
      public DeploymentBackgroundWorker(
         string strServerCustomizations,
         string strLocalCustomizations,
         string strKCBinPath,
         string strStationID) : base(new TimeSpan(0,0,0,10,0), System.Threading.ThreadPriority.Normal)
      {
         m_strServerCustomizations  = strServerCustomizations;
         m_strLocalCustomizations   = strLocalCustomizations;
         m_strKCBinFolder           = strKCBinPath;
         m_oDeployLog               = new DeploymentLogger(m_strServerCustomizations, m_strLocalCustomizations, strStationID);

         // Creates or opens the two named events up front, so DeployCustomizations can signal them
         // at the end of every run.
         CreateSystraySignalers();
      }
      #endregion

      #region BackgroundWorker Overrides
      protected override void HandleException(System.Exception oEx)
      {
         LogUtility.LogCaptureError(oEx);
      }

      protected override string GetBackgroundThreadName()
      {
          return "KCDeployment Service Background Worker";
      }

      protected override System.Threading.ApartmentState GetBackgroundApartmentState()
      {
          return System.Threading.ApartmentState.STA;
      }

      /// <summary>
      /// Runs two independent steps, each with its own catch, so a failed scan still lets the
      /// process restart run and the other way round.
      /// </summary>
      protected override bool DoWork()
      {
         try
         {
            // Example: after the first scan with m_oNextUpdateCheck at 02:00 tomorrow, calls
            // before then skip the scan. The first call after 02:00 scans, and that scan moves the
            // time to 02:00 the following day.
            if ( !m_bHasInitialScanRun ||
                 (System.DateTime.Now > m_oNextUpdateCheck &&
                 m_oNextUpdateCheck != System.DateTime.MinValue))
            {
               if (m_bValidTimeFileExists)
               {
                  CheckForNewDeployments();
               }
            }
         }
         catch (System.Exception oException)
         {
            HandleException(oException);
         }

         try
         {
            if (!m_bInitialProcessRestartRun)
            {
               // Runs on each call until a restart completes once; after that, restarts happen
               // only inside DeployCustomizations.
               RestartStoppedProcesses();
            }
         }
         catch (System.Exception oException)
         {
            HandleException(oException);
         }

         // DO NOT CHANGE THIS RETURN IN 8.0 OR PRIOR VERSIONS: THIS WILL CHANGE THE CURRENT BEHAVIOR!  KCDEPLOYMENTSERVICE CAN ONLY RUN A DEPLOYMENT WHEN ONE EXISTS AT THE TIME IT RUNS!
         return false;
      }
      #endregion

      #region Public Methods
      public bool ValidTimeFileExists
      {
         set { m_bValidTimeFileExists = value;}
      }

      /// <summary>
      /// Rolls a past time forward before storing it, unlike the UpdateTime setter, which stores
      /// the value as given.
      /// </summary>
      public void SetDeploymentCheckTime( DateTime oTimeToCheck )
      {
         m_oNextUpdateCheck = CalculateNextUpdateTime(oTimeToCheck);
      }

      /// <summary>
      /// Example: at 10:00, an input of 02:00 today becomes 02:00 tomorrow, while 14:00 today is
      /// returned unchanged. MinValue is returned unchanged, so it keeps meaning no schedule.
      /// </summary>
      private System.DateTime CalculateNextUpdateTime(System.DateTime oLastCalculatedUpdateTime)
      {
         //If the update check time has already passed, increment its value by 1 day
         if (oLastCalculatedUpdateTime < System.DateTime.Now && oLastCalculatedUpdateTime != System.DateTime.MinValue)
         {  
            oLastCalculatedUpdateTime = oLastCalculatedUpdateTime.AddDays(1);
         }

         return oLastCalculatedUpdateTime;
      }
      #endregion

      #region Deployment Service Method
      private void CheckForNewDeployments()
      {
         lock (sm_oLockObj)
         {
            try
            {
               // The scan result is handed straight to deployment. An exception from either step
               // reaches DoWork's catch after the finally below has run.
               List<Customization> oCustomizationsToDeploy = ScanDeploymentsFolder();
               DeployCustomizations(oCustomizationsToDeploy);
            }
            finally
            {
               // Marked even on failure, so a throwing first scan is not repeated at every call.
               m_bHasInitialScanRun = true;
               if (!GetIsStopping())
               {
                  // Skipped while stopping. A MinValue schedule stays MinValue, so with no check
                  // time set only the initial scan ever runs.
                  m_oNextUpdateCheck = CalculateNextUpdateTime(m_oNextUpdateCheck);
               }
            }
         }
      }

      /// <summary>
      /// Returns whatever it has collected so far when the worker is stopping or a COMException
      /// occurs; other exceptions propagate to CheckForNewDeployments.
      /// </summary>
      private List<Customization> ScanDeploymentsFolder()
      {
         List<Customization> oNeedsDeploymentList = new List<Customization>();

         try
         {
            if (GetIsStopping())
            {
               return oNeedsDeploymentList;
            }

            // Create server dir path object
            using (FileSystemUtil oFileSystemUtil = new FileSystemUtil())
            {
               // Ensures the local root exists before customizations are built against paths under
               // it.
               oFileSystemUtil.CreateDirectory(m_strLocalCustomizations);
               if (GetIsStopping())
               {
                  return oNeedsDeploymentList;
               }

               // Create customization list
               string[] saCustomizationPaths = oFileSystemUtil.GetSubDirectories(m_strServerCustomizations);
               foreach( string strCustomizationPath in saCustomizationPaths)
               {
                  if (GetIsStopping())
                  {
                     return oNeedsDeploymentList;
                  }

                  string strServerDir = Path.Combine(m_strServerCustomizations, strCustomizationPath);
                  string strLocalDir = Path.Combine(m_strLocalCustomizations, strCustomizationPath);
                  Customization oCurrentCustomization = new Customization(m_strKCBinFolder, strServerDir, strLocalDir, strCustomizationPath);
                  try
                  {
                     // Passes true only on the first scan. A KCDeployServiceException is logged as
                     // a failure but does not skip the NeedsDeployment check below, so the state
                     // the customization reached decides whether it is queued.
                     oCurrentCustomization.GetCustomizationData(!m_bHasInitialScanRun);
                  }
                  catch (KCDeployServiceException oDeploymentException)
                  {
                     m_oDeployLog.LogFailure(oCurrentCustomization.Name, oCurrentCustomization.VersionInfo, oDeploymentException.Message);
                  }
                  if (oCurrentCustomization.NeedsDeployment)
                  {
                     oNeedsDeploymentList.Add(oCurrentCustomization);
                  }
               }
            }
         }
         catch (System.Runtime.InteropServices.COMException oComException)
         {
            LogUtility.LogCaptureError(oComException);
         }

         return oNeedsDeploymentList;
      }

      /// <summary>
      /// Works in two passes. The first deploys everything it can; customizations whose Deploy
      /// returns false are retried after DoDeploymentStop has targeted processes holding their
      /// files. A failure in either pass is logged, and the loop moves on to the next
      /// customization.
      /// </summary>
      private void DeployCustomizations(List<Customization> oCustomizations)
      {
         List<Customization> oInUseCustomizations = new List<Customization>();

         //Perform deployment all non in use files
         foreach (Customization oCurrentCustomization in oCustomizations)
         {
            if (GetIsStopping())
            {
               break;
            }

            // Name and version are read inside the try so a throwing getter is logged too; in that
            // case the failure entry carries empty strings.
            string strName = string.Empty;
            string strVersionInfo = string.Empty;
            try
            {
               strName = oCurrentCustomization.Name;
               strVersionInfo = oCurrentCustomization.VersionInfo;

               if (oCurrentCustomization.Deploy())
               {
                  m_oDeployLog.LogComplete(strName, strVersionInfo);
               }
               else
               {
                  oInUseCustomizations.Add(oCurrentCustomization);
               }
            }
            catch (System.Exception oException)
            {
               LogUtility.LogCaptureError(oException);
               m_oDeployLog.LogFailure(strName, strVersionInfo, oException.Message);
            }
         }

         //Trigger stopping of required processes
         bool bDeploymentStopDone = DoDeploymentStop(oInUseCustomizations);

         //If we couldn't stop any processes, skip into the deployment attempt and then restart processes
         if (!GetIsStopping() && bDeploymentStopDone)
         {
            //Wait for shutdown of required processes
            //Incase of failure customizations will be deployed in next scan
            Thread.Sleep(cm_nProcessTerminationWait);
         }

         //Process remaining customizations
         bool bDeploymentPendingReboot = false;
         // Also entered while the worker is stopping: each remaining customization is then logged
         // as pending reboot without a deploy attempt.
         foreach (Customization oCurrentCustomization in oInUseCustomizations)
         {
            string strName = string.Empty;
            string strVersionInfo = string.Empty;
            try
            {
               strName = oCurrentCustomization.Name;
               strVersionInfo = oCurrentCustomization.VersionInfo;

               if (GetIsStopping())
               {
                  m_oDeployLog.LogPendingReboot(strName, strVersionInfo);
                  bDeploymentPendingReboot = true;
                  continue;
               }

               if (oCurrentCustomization.Deploy())
               {
                  m_oDeployLog.LogComplete(strName, strVersionInfo);
               }
               else
               {
                  m_oDeployLog.LogPendingReboot(strName, strVersionInfo);
                  bDeploymentPendingReboot = true;
               }
            }
            catch (System.Exception oException)
            {
               LogUtility.LogCaptureError(oException);
               m_oDeployLog.LogFailure(strName, strVersionInfo, oException.Message);
            }
         }

         // Fire the event which notifies processes on this station that we have a pending deployment
         if (bDeploymentPendingReboot)
         {
            // Exactly one of the two auto-reset events is set per run, even while stopping. An
            // empty customization list sets the reset event.
            m_oSetCustomDeploymentEvent.Set();
         }
         else
         {
            m_oResetCustomDeploymentEvent.Set();
         }

         if (GetIsStopping())
         {
            return;
         }

         //If we stopped required services wait to restart them until deployment is over
         if (bDeploymentStopDone)
         {
            // Runs only when DoDeploymentStop returned true; otherwise stopped processes wait for
            // the next restart run.
            RestartStoppedProcesses();
         }
      }

      /// <summary>
      /// First restarts processes left stopped by an earlier run, then has ProcessManager stop
      /// whatever uses the in-use customizations' files. Returns true only when ProcessManager
      /// reports DoStopServices true and SetServicesToManual false after its run. Returns false for
      /// an empty list or while stopping.
      /// </summary>
      private bool DoDeploymentStop(List<Customization> oInUseCustomizations)
      {
         bool bShouldSleep = false;

         if (!GetIsStopping())
         {
            RestartStoppedProcesses();
         }

         if (!GetIsStopping() && oInUseCustomizations.Count > 0)
         {
            ProcessManager oProcessManager   = new ProcessManager();
            oProcessManager.EnableLogging    = false;
            foreach (Customization oCustomization in oInUseCustomizations)
            {
               foreach (KeyValuePair<string, string> kvp in oCustomization.CustomizationFiles)
               {
                  // Targets are the dictionary values of CustomizationFiles; the keys are not used
                  // here.
                  oProcessManager.AddTargetFileOrFolder(kvp.Value);
               }
            }
            oProcessManager.DoDeploymentStop = true;
            oProcessManager.DoWork();
            bShouldSleep = oProcessManager.DoStopServices && !oProcessManager.SetServicesToManual;
         }

         return bShouldSleep;
      }

      private void RestartStoppedProcesses()
      {
         ProcessManager oProcessManager = new ProcessManager();
         oProcessManager.EnableLogging    = false;
         oProcessManager.DoRestartServices   = true;
         oProcessManager.DoWork();

         // Set only after DoWork returns normally.
         m_bInitialProcessRestartRun = true;
      }

      /// <summary>
      /// Grants Everyone full control, so processes under any account can open and wait on the
      /// events. If an event already exists, the existing one is opened and the created-new flag is
      /// ignored.
      /// </summary>
      private void CreateSystraySignalers()
      {
         // setup security such that all users on the system can access the non-listed access
         SecurityIdentifier oFullControlSampleSID = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
         EventWaitHandleSecurity oEventSecurity = new EventWaitHandleSecurity();
         EventWaitHandleAccessRule oRule = new EventWaitHandleAccessRule(oFullControlSampleSID, EventWaitHandleRights.FullControl, AccessControlType.Allow);
         oEventSecurity.AddAccessRule(oRule);
         bool bCreateNewRequiredIsCallersResponsibility;
         m_oSetCustomDeploymentEvent = new EventWaitHandle(false, EventResetMode.AutoReset, cm_strSetEventName, out bCreateNewRequiredIsCallersResponsibility, oEventSecurity);
         m_oResetCustomDeploymentEvent = new EventWaitHandle(false, EventResetMode.AutoReset, cm_strResetEventName, out bCreateNewRequiredIsCallersResponsibility, oEventSecurity);
      }
      #endregion

      #region Properties
      /// <summary>
      /// Stores the value as given, without the one-day roll-forward that SetDeploymentCheckTime
      /// applies.
      /// </summary>
      internal System.DateTime UpdateTime
      {
         get { return m_oNextUpdateCheck; }
         set { m_oNextUpdateCheck = value; }
      }
      #endregion
   }
}
