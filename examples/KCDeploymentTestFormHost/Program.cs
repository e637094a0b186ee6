// Example program for part 051: opens its debug window (KCDeploymentServiceTestForm), which
// nothing in the part starts. Start runs the deployment monitor as the service would, Force Deploy
// has it scan at its next poll, Refresh shows the time file's state and the next check, Stop ends it.
using System;
using System.Windows.Forms;
using Galtarix.KCDeploymentService;

namespace Galtarix.KCDeploymentService.TestFormHost
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.Run(new KCDeploymentServiceTestForm());
        }
    }
}
