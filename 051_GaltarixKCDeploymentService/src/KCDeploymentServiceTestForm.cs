/*
 * Hosts a DeploymentMonitor in a window so the deployment service can be run interactively. Start
 * creates and initializes the monitor, Stop or closing the form disposes it, and Force Deploy
 * calls ForceDeployment on it. Force Deploy and Stop are enabled only while a monitor exists.
 * Refresh copies the monitor's file-watcher timer state and background worker scan time into the
 * labels.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Galtarix.KCDeploymentService
{
   public class KCDeploymentServiceTestForm : System.Windows.Forms.Form
   {
      #region Member Variables
      private System.ComponentModel.IContainer components = null;
      private System.Windows.Forms.Button btnStart;
      private System.Windows.Forms.Button btnStop;
      private System.Windows.Forms.Label lblTimeFile;
      private System.Windows.Forms.Label lblTimeFileStatus;
      private System.Windows.Forms.Label lblTimeToCheck;
      private System.Windows.Forms.Label lblNextUpdateTime;
      private System.Windows.Forms.Label lblUpdateTimer;
      private System.Windows.Forms.Label lblTimeInterval;
      private System.Windows.Forms.Button btnRefresh;
      private System.Windows.Forms.Button btnTriggerDeployment;
      private System.Windows.Forms.ToolTip ttHelper;
      /// <summary>
      /// Null while stopped; Refresh and the Stop and closing handlers check it before use.
      /// </summary>
      private DeploymentMonitor m_oDebugDeployer;
      #endregion

      #region Constructors
      public KCDeploymentServiceTestForm()
      {
         System.Windows.Forms.Application.EnableVisualStyles();
         InitializeComponent();
         btnStart.Enabled = true;
         btnTriggerDeployment.Enabled = false;
         btnStop.Enabled = false;
         // Runs before any monitor exists, so the status labels start out blank.
         Refresh();
      }
      #endregion

      #region Windows Form Designer generated code
      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      /// <summary>
      /// Designer layout: the tooltip appears after 1 ms and stays up for 10 seconds.
      /// </summary>
      private void InitializeComponent()
      {
         this.components = new System.ComponentModel.Container();
         this.btnStart = new System.Windows.Forms.Button();
         this.btnStop = new System.Windows.Forms.Button();
         this.lblTimeFile = new System.Windows.Forms.Label();
         this.lblTimeFileStatus = new System.Windows.Forms.Label();
         this.lblTimeToCheck = new System.Windows.Forms.Label();
         this.lblNextUpdateTime = new System.Windows.Forms.Label();
         this.lblUpdateTimer = new System.Windows.Forms.Label();
         this.lblTimeInterval = new System.Windows.Forms.Label();
         this.btnRefresh = new System.Windows.Forms.Button();
         this.btnTriggerDeployment = new System.Windows.Forms.Button();
         this.ttHelper = new System.Windows.Forms.ToolTip(this.components);
         this.SuspendLayout();
         // 
         // btnStart
         // 
         this.btnStart.Location = new System.Drawing.Point(12, 64);
         this.btnStart.Name = "btnStart";
         this.btnStart.Size = new System.Drawing.Size(94, 28);
         this.btnStart.TabIndex = 0;
         this.btnStart.Text = "Start";
         this.btnStart.UseVisualStyleBackColor = true;
         this.btnStart.Click += new System.EventHandler(this.btnStart_Click);
         this.btnStart.MouseHover += new System.EventHandler(this.btnStart_MouseHover);
         // 
         // btnStop
         // 
         this.btnStop.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
         this.btnStop.Location = new System.Drawing.Point(228, 64);
         this.btnStop.Name = "btnStop";
         this.btnStop.Size = new System.Drawing.Size(94, 28);
         this.btnStop.TabIndex = 1;
         this.btnStop.Text = "Stop";
         this.btnStop.UseVisualStyleBackColor = true;
         this.btnStop.Click += new System.EventHandler(this.btnStop_Click);
         // 
         // lblTimeFile
         // 
         this.lblTimeFile.AutoSize = true;
         this.lblTimeFile.Location = new System.Drawing.Point(21, 168);
         this.lblTimeFile.Name = "lblTimeFile";
         this.lblTimeFile.Size = new System.Drawing.Size(52, 13);
         this.lblTimeFile.TabIndex = 2;
         this.lblTimeFile.Text = "Time file: ";
         // 
         // lblTimeFileStatus
         // 
         this.lblTimeFileStatus.AutoSize = true;
         this.lblTimeFileStatus.Location = new System.Drawing.Point(72, 168);
         this.lblTimeFileStatus.Name = "lblTimeFileStatus";
         this.lblTimeFileStatus.Size = new System.Drawing.Size(49, 13);
         this.lblTimeFileStatus.TabIndex = 3;
         this.lblTimeFileStatus.Text = "<Status>";
         // 
         // lblTimeToCheck
         // 
         this.lblTimeToCheck.AutoSize = true;
         this.lblTimeToCheck.Location = new System.Drawing.Point(21, 193);
         this.lblTimeToCheck.Name = "lblTimeToCheck";
         this.lblTimeToCheck.Size = new System.Drawing.Size(198, 13);
         this.lblTimeToCheck.TabIndex = 4;
         this.lblTimeToCheck.Text = "Time next update check will take place: ";
         // 
         // lblNextUpdateTime
         // 
         this.lblNextUpdateTime.AutoSize = true;
         this.lblNextUpdateTime.Location = new System.Drawing.Point(220, 193);
         this.lblNextUpdateTime.Name = "lblNextUpdateTime";
         this.lblNextUpdateTime.Size = new System.Drawing.Size(103, 13);
         this.lblNextUpdateTime.TabIndex = 5;
         this.lblNextUpdateTime.Text = "<Next update Time>";
         // 
         // lblUpdateTimer
         // 
         this.lblUpdateTimer.AutoSize = true;
         this.lblUpdateTimer.Location = new System.Drawing.Point(21, 218);
         this.lblUpdateTimer.Name = "lblUpdateTimer";
         this.lblUpdateTimer.Size = new System.Drawing.Size(104, 13);
         this.lblUpdateTimer.TabIndex = 6;
         this.lblUpdateTimer.Text = "Time to next update:";
         // 
         // lblTimeInterval
         // 
         this.lblTimeInterval.AutoSize = true;
         this.lblTimeInterval.Location = new System.Drawing.Point(220, 218);
         this.lblTimeInterval.Name = "lblTimeInterval";
         this.lblTimeInterval.Size = new System.Drawing.Size(82, 13);
         this.lblTimeInterval.TabIndex = 7;
         this.lblTimeInterval.Text = "<Timer interval>";
         // 
         // btnRefresh
         // 
         this.btnRefresh.Anchor = System.Windows.Forms.AnchorStyles.Top;
         this.btnRefresh.Location = new System.Drawing.Point(120, 64);
         this.btnRefresh.Name = "btnRefresh";
         this.btnRefresh.Size = new System.Drawing.Size(94, 28);
         this.btnRefresh.TabIndex = 8;
         this.btnRefresh.Text = "Refresh";
         this.btnRefresh.UseVisualStyleBackColor = true;
         this.btnRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
         // 
         // btnTriggerDeployment
         // 
         this.btnTriggerDeployment.Location = new System.Drawing.Point(12, 98);
         this.btnTriggerDeployment.Name = "btnTriggerDeployment";
         this.btnTriggerDeployment.Size = new System.Drawing.Size(94, 28);
         this.btnTriggerDeployment.TabIndex = 9;
         this.btnTriggerDeployment.Tag = "";
         this.btnTriggerDeployment.Text = "Force Deploy";
         this.btnTriggerDeployment.UseVisualStyleBackColor = true;
         this.btnTriggerDeployment.Click += new System.EventHandler(this.btnTriggerDeployment_Click);
         this.btnTriggerDeployment.MouseHover += new System.EventHandler(this.btnTriggerDeployment_MouseHover);
         // 
         // ttHelper
         // 
         this.ttHelper.AutoPopDelay = 10000;
         this.ttHelper.InitialDelay = 1;
         this.ttHelper.ReshowDelay = 1;
         this.ttHelper.ShowAlways = true;
         // 
         // KCDeploymentServiceTestForm
         // 
         this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.ClientSize = new System.Drawing.Size(334, 295);
         this.Controls.Add(this.btnTriggerDeployment);
         this.Controls.Add(this.btnRefresh);
         this.Controls.Add(this.lblTimeInterval);
         this.Controls.Add(this.lblUpdateTimer);
         this.Controls.Add(this.lblNextUpdateTime);
         this.Controls.Add(this.lblTimeToCheck);
         this.Controls.Add(this.lblTimeFileStatus);
         this.Controls.Add(this.lblTimeFile);
         this.Controls.Add(this.btnStop);
         this.Controls.Add(this.btnStart);
         this.Name = "KCDeploymentServiceTestForm";
         this.Text = "KCDeployServiceTestForm";
         this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.KCDeploymentServiceTestForm_FormClosing);
         this.ResumeLayout(false);
         this.PerformLayout();
      }
      #endregion

      #region Form Event Handlers
      private void btnStart_Click(object sender, EventArgs e)
      {
         try
         {
            // On any failure, the Stop handler disposes any monitor already assigned and resets
            // the buttons, leaving Start enabled.
            m_oDebugDeployer = new DeploymentMonitor();
            m_oDebugDeployer.InitializeDeploymentMonitor();
         }
         catch (System.Exception oException)
         {
            LogUtility.LogCaptureError(oException);
            btnStop_Click(this, new System.EventArgs());
            return;
         }
         btnStart.Enabled = false;
         btnTriggerDeployment.Enabled = true;
         btnStop.Enabled = true;

         Refresh();
      }
      
      private void btnStart_MouseHover(object sender, EventArgs e)
      {
         ttHelper.SetToolTip(btnStart, "Simulates starting the Deployment Service.");
      }

      private void btnTriggerDeployment_Click(object sender, EventArgs e)
      {
         // Has no null check; it relies on the button being enabled only while a monitor exists.
         m_oDebugDeployer.ForceDeployment();
      }

      private void btnTriggerDeployment_MouseHover(object sender, EventArgs e)
      {
         ttHelper.SetToolTip(btnTriggerDeployment, "Forces a deployment to occur the next time the DeploymentBackgroundWorker polls for available work.");
      }

      private void btnStop_Click(object sender, EventArgs e)
      {
         if (m_oDebugDeployer != null)
         {
            m_oDebugDeployer.Dispose();
            m_oDebugDeployer = null;
         }

         btnStart.Enabled = true;
         btnTriggerDeployment.Enabled = false;
         btnStop.Enabled = false;

         Refresh();
      }

      /// <summary>
      /// Disposes the monitor when the window closes, whether or not Stop was pressed.
      /// </summary>
      private void KCDeploymentServiceTestForm_FormClosing(object sender, FormClosingEventArgs e)
      {
         if (m_oDebugDeployer != null)
         {
            m_oDebugDeployer.Dispose();
            m_oDebugDeployer = null;
         }
      }
      #endregion

      #region Methods
      public override void Refresh()
      {
         //populate form elements
         if (m_oDebugDeployer != null)
         {
            // An enabled recreate timer is shown as the time file being absent.
            if (m_oDebugDeployer.m_oRecreateFileWatcherTimer.Enabled)
            {
               lblTimeFileStatus.Text = "Not present";
            }
            else
            {
               lblTimeFileStatus.Text = "Present";
            }
            
            if (m_oDebugDeployer.GetBackgroundWorkerScanTime() != DateTime.MinValue)
            {
               lblNextUpdateTime.Text = m_oDebugDeployer.GetBackgroundWorkerScanTime().ToString();
               // Computed as scan time minus now, so a scan time that has passed shows as a
               // negative span. Example: a scan at 02:00 read at 01:30 shows 00:30:00.
               lblTimeInterval.Text = TimeSpan.FromTicks(m_oDebugDeployer.GetBackgroundWorkerScanTime().Ticks - System.DateTime.Now.Ticks).ToString();
            }
            else
            {
               lblNextUpdateTime.Text = "Never";
               lblTimeInterval.Text = "";
            }           
         }
         else
         {
            // Without a monitor, the three value labels are cleared rather than left showing the
            // last monitor's state.
            lblTimeFileStatus.Text = "";
            lblNextUpdateTime.Text = "";
            lblTimeInterval.Text = "";
         }

         base.Refresh();
      }

      private void btnRefresh_Click(object sender, EventArgs e)
      {
         Refresh();
      }
      #endregion
   }
}
