// Stand-in for the batch restore engine of the central site server (ACI Service,
// Galtarix.ACIService.RestoreBatches.KcsnRestoreBatches), which restores the batches kept as CAB files
// in a folder, and their metadata, into the central site. That server is not here: this stand-in
// restores nothing and says so.
using System;

namespace Galtarix.ACIService.RestoreBatches
{
    public class KcsnRestoreBatches : IDisposable
    {
        /// <summary>The restore's result, which KcnsRestoreBatches returns as its exit code.</summary>
        public enum StatusEnum
        {
            SUCCESS = 0,
            E_LOGIN_VALIDATE,
            E_LOGIN_REQUIRED,
            E_LOGIN_FAILED,
            E_BAD_CMD,
            E_ERROR
        }

        /// <summary>Whether the CAB files of the restored batches are deleted afterwards.</summary>
        public bool DeleteCABedBatches { get; set; }

        public StatusEnum RestoreAllBatches(string strPath)
        {
            throw new NotSupportedException("The batch restore engine of the central site server (ACI Service) is not here: no batch was restored from " + strPath + ".");
        }

        public void Dispose()
        {
        }
    }
}
