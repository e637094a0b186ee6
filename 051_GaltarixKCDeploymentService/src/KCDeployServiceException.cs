/*
 * Deployment failures as exceptions that carry a KCDeployExceptionEnum code beside their message.
 * The public constructors build the message, with details after a line break or an exit code in
 * parentheses, and all pass through the protected constructor. Only that constructor stores the
 * code and an inner exception. The two subclasses fix their own code and format their message from
 * KCDeployRes texts.
 */
using System;

namespace Galtarix.KCDeploymentService
{
    /// <summary>A failure of a deployment, with its error code; further details follow the message.</summary>
    public class KCDeployServiceException : Exception
    {
        public KCDeployServiceException(KCDeployExceptionEnum eError, string strMessage)
            : this(eError, strMessage, (Exception)null)
        {
        }

        public KCDeployServiceException(KCDeployExceptionEnum eError, string strMessage, string strDetails)
            : this(eError, strMessage + Environment.NewLine + strDetails, (Exception)null)
        {
        }

        /// <summary>
        /// The exit code goes in parentheses after the message: "Setup failed" with code 5 becomes
        /// "Setup failed (5)".
        /// </summary>
        public KCDeployServiceException(KCDeployExceptionEnum eError, string strMessage, int nExitCode)
            : this(eError, strMessage + " (" + nExitCode + ")", (Exception)null)
        {
        }

        protected KCDeployServiceException(KCDeployExceptionEnum eError, string strMessage, Exception oInner)
            : base(strMessage, oInner)
        {
            ErrorCode = eError;
        }

        /// <summary>
        /// This is set only by the protected constructor. LogUtility logs it as an int, as the
        /// error number of the entry.
        /// </summary>
        public KCDeployExceptionEnum ErrorCode { get; private set; }
    }

    public class KCDeployCopyFileException : KCDeployServiceException
    {
        public KCDeployCopyFileException(string strSource, string strDestination, string strError)
            : base(KCDeployExceptionEnum.CopyFilesError, string.Format(KCDeployRes.FileCopyError, strSource) + " -> " + strDestination + ": " + strError)
        {
        }
    }

    public class KCDeployDetectInUseFilesException : KCDeployServiceException
    {
        public KCDeployDetectInUseFilesException(string strFile, Exception oInner)
            : base(KCDeployExceptionEnum.DetectFilesInUseError, string.Format(KCDeployRes.InUseFileException, strFile), oInner)
        {
        }
    }
}
