using System;
using System.ServiceProcess;

namespace Galtarix.KCDeploymentService
{
    /// <summary>
    /// The deployment service: from its start to its stop a DeploymentMonitor deploys the
    /// customizations of the server to this station.
    /// </summary>
    public class KCDeploymentService : ServiceBase
    {
        private DeploymentMonitor m_oMonitor;

        public KCDeploymentService()
        {
            ServiceName = "KCDeploymentService";
        }

        protected override void OnStart(string[] args)
        {
            try
            {
                m_oMonitor = new DeploymentMonitor();
                m_oMonitor.InitializeDeploymentMonitor();
            }
            catch (Exception oException)
            {
                LogUtility.LogCaptureError(oException);
                throw;
            }
        }

        protected override void OnStop()
        {
            if (m_oMonitor != null)
            {
                m_oMonitor.Dispose();
                m_oMonitor = null;
            }
        }
    }
}
