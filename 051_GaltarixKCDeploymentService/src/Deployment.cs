using System.ServiceProcess;

namespace Galtarix.KCDeploymentService
{
    internal static class Deployment
    {
        /// <summary>
        /// The main entry point for the process
        /// </summary>
        private static void Main()
        {
            // ServiceBase.Run blocks until the service stops and expects the service control
            // manager to have started the process.
            ServiceBase[] ServicesToRun = new ServiceBase[] 
			{ 
				new KCDeploymentService()
			};
            ServiceBase.Run(ServicesToRun);
        }
    }
}
