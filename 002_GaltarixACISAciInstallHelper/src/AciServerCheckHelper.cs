/*
 * Sends an HTTP GET to a server's configuration endpoint with the query "config=write" and returns
 * the response body as text. The class is exposed to COM through a dual interface so an installer
 * can call it. The request URI is built from the caller's host string, and a 90-second timeout
 * applies. Failures are logged and rethrown, and the reader and response are closed whether or not
 * the read succeeds.
 */
namespace Galtarix.ACIS.AciInstallHelper
{
    using System;
    using System.IO;
    using System.Net;
    using System.Runtime.InteropServices;
    using Galtarix.RENLETEC.Log;
    using Galtarix.RENLETEC.Remoting;

	/// <summary>
	/// Helper class to invoke server methods remotely for installer.
	/// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("1112E949-A1FD-4302-A4FF-9D454F906EF3")]
    [ComVisible(true)]
    public interface IAciServerCheckHelper
    {
        string GetACISWriteCheckResult(string strACIServer);
     }


    [Guid("7FAAA510-F0CB-425d-A031-64CD0E0E9E10")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public class AciServerCheckHelper : IAciServerCheckHelper
    {
        /// <summary>
        /// Timeout in seconds; it is multiplied by 1000 because HttpWebRequest.Timeout takes
        /// milliseconds.
        /// </summary>
        private const int cm_nClientTimeOut = 90;

        public string GetACISWriteCheckResult(string strACIServer)
        {
            string strResponse = "";
            HttpWebResponse oResponse = null;
            StreamReader oStream = null;

            using( KdbLog oKdbLog = new KdbLog ())
            {
                string strRequestURI = "http://" + strACIServer + "/acis/config.acis?config=write";
                oKdbLog.LogVariable("strRequestURL", strRequestURI);

                try
                {
                    HttpWebRequest oRequest = (HttpWebRequest) WebRequest.Create(strRequestURI);
                    oRequest.Timeout = cm_nClientTimeOut * 1000;
                    oResponse = (HttpWebResponse) oRequest.GetResponse();
                    oStream = new StreamReader (oResponse.GetResponseStream());
                    strResponse = oStream.ReadToEnd();
                }
                catch( Exception oException )
                {
                    oKdbLog.Log(oException);
                    throw;
                }
                finally
                {
                    // Each handle is closed only if it was created, so a failure in GetResponse,
                    // before the reader exists, still closes whatever was opened.
                    if(null!= oStream)
                    {
                        oStream.Close();
                    }
                    if(null!= oResponse)
                    {
                        oResponse.Close();
                    }
                }
            }
            return strResponse;
        }
    }
}
