using System;
using System.Runtime.InteropServices;
using Galtarix.RENLETEC.Log;
using Galtarix.ACIClient;

namespace Galtarix.RsaActivator
{
    /// <summary>
    /// implements the main function. Short running program to activate the RSA
    /// </summary>
    internal class RsaActivator
    {

        /// <summary>
        /// Program entry point
        /// </summary>
        /// <returns>0 no error, 1 com exception, 2 unknown exception</returns>
        private static int Main(string[] args)
        {
            RsaActivator objActivator = new RsaActivator();

            // The enum values are the process exit code the installer checks: 0 success, 1 COM
            // failure, 2 any other failure.
            return (int)objActivator.ActivateRSA();
        }

        /// <summary>
        /// Main function for activating the RSA certificate
        /// </summary>
        private ExecutionResult ActivateRSA()
        {
            CaptureLog log = new CaptureLog();

            Client client = null;

            try
            {
                // init a capture client object and call it's ActivateRSA method
                client = new Client();
                client.ActivateRSA();
                return ExecutionResult.NormalExecution;
            }
            catch (COMException exCom)
            {
                // The (short) cast keeps only the low 16 bits of the HRESULT, so the facility and
                // severity bits are not logged.
                log.LogError(exCom.Source, 0, 0, (short)exCom.ErrorCode, 0, 0, exCom.Message, "", "");
                return ExecutionResult.ComException;
            }
            catch (Exception ex)
            {
                log.LogError(ex.Source, 0, 0, 0, 0, 0, ex.Message, "", "");
                return ExecutionResult.UnknownException;
            }
            finally
            {
                // client stays null when the constructor throws, so Dispose is only called on an
                // object that was actually created.
                if (client != null)
                {
                    client.Dispose();
                }
            }
        }

        /// <summary>
        /// indicates the result of executing RsaActivator.exe
        /// </summary>
        private enum ExecutionResult
        {
            NormalExecution = 0,
            /// <summary>
            /// These values are returned as the exit code, so changing them changes what the
            /// installer sees.
            /// </summary>
            ComException =  1,
            UnknownException = 2
        }
    }
}
