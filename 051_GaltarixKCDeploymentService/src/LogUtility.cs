using System;
using Galtarix.RENLETEC.Log;

namespace Galtarix.KCDeploymentService
{
    /// <summary>Errors of the deployment go to the product's error log, with their error code.</summary>
    internal static class LogUtility
    {
        public static void LogCaptureError(Exception oException)
        {
            KCDeployServiceException oDeployException = oException as KCDeployServiceException;
            new CaptureLog().LogError(oException.Source ?? "KCDeploymentService", oDeployException != null ? (int)oDeployException.ErrorCode : 0,
                0, 0, 0, 0, oException.Message, oException.GetType().FullName, oException.StackTrace);
        }
    }
}
