using System.ComponentModel;
using System.ServiceProcess;

using Galtarix.Capture.WmiProvider;

namespace Galtarix.Capture.SiteMonitorService
{
    /// <summary>
    /// Class SiteMonitorService.
    /// Class to implement the site monitor service.
    /// Inherits ServiceBase.
    /// </summary>
    public class SiteMonitorService : ServiceBase
    {
        private IContainer components = null;

        /// <summary>
        /// Holds the published site between OnStart and OnStop, and stays null when no Enterprise
        /// licence was found at start.
        /// </summary>
        private Galtarix.Capture.WmiProvider.ICaptureSite captureSite = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Initialize component.
        /// </summary>
        private void InitializeComponent()
        {
            // 
            // SiteMonitorService
            // 
            ServiceName = "Galtarix Site Monitor Service";
        }

        /// <summary>
        /// Constructs a new instance of class SiteMonitorService.
        /// </summary>
        public SiteMonitorService()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Prepare for startup.
        /// We only do meaningful work at startup if we have an Enterprise license.
        /// Otherwise we just run as a dummy service that, among other things, does not publish WMI classes.
        /// </summary>
        /// <param name="args"></param>
        protected override void OnStart(string[] args)
        {
            // The licence is checked at every start, so adding or removing a licence takes effect
            // at the next service start rather than at install.
            if (ProjectInstaller.HasEnterpriseLicense())
            {
                captureSite = InstrumentationProvider.PublishSite();
            }
        }

        /// <summary>
        /// Clean up on stop.
        /// </summary>
        protected override void OnStop()
        {
            // Releasing the reference is the only stop action, so an unlicensed instance has
            // nothing to undo here.
            captureSite = null;
        }
    }
}
