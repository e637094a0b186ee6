/*
 * Runs an external program on a worker thread while the calling thread keeps the UI responsive,
 * optionally showing a small message window during the run. Execute copies its arguments into
 * fields. It then either shows the form, whose Load handler starts the thread, or starts the
 * thread directly. DoWork reads those fields, starts the process and sets m_bThreadExited in its
 * finally block. Meanwhile Execute polls that flag with DoEvents, closes the form if it was shown,
 * and returns m_nExitCode.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using Galtarix.RENLETEC.Forms;

namespace Galtarix.Installation
{
   public partial class AppLauncher : Form
   {
      /// <summary>
      /// Required designer class.
      /// </summary>
      private System.ComponentModel.IContainer components;
      private Label lblMessage;
      private PictureBox pictIcon;
      private string m_strCmdPath = "";
      private string m_strCmdLineArgs = "";
      private bool m_bWaitForExit = false;
      /// <summary>
      /// Set only when the process is waited on or a Win32Exception occurs; otherwise Execute
      /// returns whatever value it already held (0 on a new instance).
      /// </summary>
      private int m_nExitCode = 0;
      private ProcessWindowStyle m_eWindowStyle = ProcessWindowStyle.Hidden;
      private string m_strWorkingDirectory = null;
      private Thread m_oThread = null;
      /// <summary>
      /// Written by the worker thread and read by the polling loop in Execute.
      /// </summary>
      private bool m_bThreadExited = false;

      public AppLauncher()
      {
         //
         // Required for Windows Form Designer support
         //
         InitializeComponent();
         // Shows the form's own icon as a bitmap in the picture box.
         pictIcon.Image = Icon.ToBitmap();
         DorvolinFormResourceManager.ReplaceProductTokens(this);
      }

#region ---------- Properties ------------------------------------------

      public string Message
      {
         get { return lblMessage.Text; }
         set { lblMessage.Text = value; }
      }

#endregion ------- Properties ------------------------------------------

#region ---------- Public Methods --------------------------------------

      public int Execute( string strCmdPath, 
                          string strCmdLineArgs, 
                          bool bWaitForExit, 
                          bool bShowProgressDialog )
      {
         // Same as the five-argument overload with the child window hidden.
         int nResult = Execute(strCmdPath, strCmdLineArgs, bWaitForExit, bShowProgressDialog, ProcessWindowStyle.Hidden);
         return nResult;
      }

      public int Execute( string strCmdPath, 
                          string strCmdLineArgs, 
                          bool bWaitForExit, 
                          bool bShowProgressDialog, 
                          ProcessWindowStyle eWindowStyle )
      {
          return Execute(strCmdPath, strCmdLineArgs, bWaitForExit, bShowProgressDialog, eWindowStyle, string.Empty);
      }

      public int Execute(string strCmdPath, 
         string strCmdLineArgs, 
         bool bWaitForExit, 
         bool bShowProgressDialog, 
         ProcessWindowStyle eWindowStyle, 
         string strWorkingDirectory)
      {
         m_strCmdPath = strCmdPath;
         m_strCmdLineArgs = strCmdLineArgs;
         m_bWaitForExit = bWaitForExit;
         m_eWindowStyle = eWindowStyle;
          m_strWorkingDirectory = strWorkingDirectory;
          // Cleared before the worker starts so the wait loop below waits for this run's worker,
          // not an earlier one.
          m_bThreadExited = false;

          // With the dialog shown, the thread is started by ProgressDialog_Load rather than here,
          // so each call starts exactly one worker.
          if (bShowProgressDialog)
         {
            Show(); 
         }
         else
         {
            StartBackgroundThread();
         }

         // Polls every 100 ms while DoEvents lets the form paint. When bWaitForExit is false, the
         // worker finishes right after Process.Start, so this loop ends almost at once.
         while (!m_bThreadExited)
         {
            System.Windows.Forms.Application.DoEvents();
            Thread.Sleep(100);
         }

         if (bShowProgressDialog)
         {
            Close();
         }

         return m_nExitCode;
      }
#endregion ------- Public Methods --------------------------------------

#region ---------- Event Handlers --------------------------------------
      private void ProgressDialog_Load(object sender, EventArgs e)
      {
         StartBackgroundThread();
      }
#endregion ------- Event Handlers --------------------------------------

#region ---------- Private Methods -------------------------------------

      private void StartBackgroundThread()
      {
         m_oThread = new Thread( new ThreadStart( DoWork ) );
         m_oThread.Start();
      }

      /// <summary>
      /// A Win32Exception, for example when the file cannot be started, yields exit code -1. Any
      /// other exception is swallowed and leaves the exit code unchanged.
      /// </summary>
      private void DoWork()
      {
         try
         {
            Process oProcess = new Process();
            oProcess.StartInfo.FileName = m_strCmdPath;
            oProcess.StartInfo.Arguments = m_strCmdLineArgs;
            oProcess.StartInfo.WindowStyle = m_eWindowStyle;
            oProcess.StartInfo.WorkingDirectory = m_strWorkingDirectory;
            oProcess.Start();
            if (m_bWaitForExit)
            {
               oProcess.WaitForExit();
               m_nExitCode = oProcess.ExitCode;
            }
         }
         catch (Exception ex)
         {
            if (ex is Win32Exception)
            {
               m_nExitCode = -1;
            }
         }
         finally
         {
            // Set in finally so the wait loop in Execute ends even when the process fails to
            // start.
            m_bThreadExited = true;
         }
      }
#endregion ------ Private Methods -------------------------------------

   }
}
