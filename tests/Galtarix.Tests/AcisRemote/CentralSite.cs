using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using System.Text;
using System.Threading;
using Galtarix.ACIS.ACISInterface;

namespace Galtarix.Tests.AcisRemote
{
    /// <summary>
    /// Stands in for a central site on this machine (http://localhost:port/acis/): its web server's
    /// handlers config.acis (service, version, cache), upload.acis (files posted, deletes) and
    /// service.acis, which forwards remoting calls to the ACI service named in its uri (IACIServer on
    /// an HTTP remoting channel of its own). The test answers the service's operations.
    /// </summary>
    public sealed class CentralSite : IDisposable
    {
        public delegate object AnswerHandler(ACIClientOperationsEnum eOperation, object[] aoArgs, ref object[] aoRefArgs);

        public readonly string Url;
        public readonly List<string> Requests = new List<string>();   // "GET config.acis?config=service"
        public readonly List<KeyValuePair<ACIClientOperationsEnum, object[]>> Calls = new List<KeyValuePair<ACIClientOperationsEnum, object[]>>();
        public readonly List<string> Uploads = new List<string>();    // "upload|delete <aciupload> <TID> <body>"
        public AnswerHandler Answer = delegate { return null; };
        public int Status = 200;                // answer of every web request
        public int UploadStatus = 200;
        public int Delay;                       // milliseconds before each answer
        public string Version = "ACIComponent version:8.0.0";
        public string Login;                    // "user:password" that requests must carry (Basic)
        public string SeenLogin;

        private readonly HttpListener m_oListener = new HttpListener();
        private readonly HttpServerChannel m_oChannel;
        private readonly AciService m_oService;
        private readonly int m_nServicePort = FreePort();

        public CentralSite()
        {
            Url = "http://localhost:" + FreePort() + "/acis/";
            m_oChannel = new HttpServerChannel("acis-" + m_nServicePort, m_nServicePort);
            ChannelServices.RegisterChannel(m_oChannel, false);
            m_oService = new AciService { Site = this };
            RemotingServices.Marshal(m_oService, "IACIServer");
            m_oListener.Prefixes.Add(Url);
            m_oListener.Start();
            new Thread(Listen) { IsBackground = true }.Start();
        }

        public static int FreePort()
        {
            TcpListener oFree = new TcpListener(IPAddress.Loopback, 0);
            oFree.Start();
            int nPort = ((IPEndPoint)oFree.LocalEndpoint).Port;
            oFree.Stop();
            return nPort;
        }

        public ACIClientOperationsEnum[] Operations()
        {
            lock (Calls) return Calls.ConvertAll(c => c.Key).ToArray();
        }

        private void Listen()
        {
            try
            {
                while (true)
                {
                    HttpListenerContext oContext = m_oListener.GetContext();
                    ThreadPool.QueueUserWorkItem(delegate { Handle(oContext); });
                }
            }
            catch (HttpListenerException) { }
            catch (ObjectDisposedException) { }
        }

        private void Handle(HttpListenerContext oContext)
        {
            HttpListenerRequest oRequest = oContext.Request;
            HttpListenerResponse oResponse = oContext.Response;
            string strHandler = Path.GetFileName(oRequest.Url.AbsolutePath);
            lock (Requests) Requests.Add(oRequest.HttpMethod + " " + strHandler + oRequest.Url.Query);
            string strAuth = oRequest.Headers["Authorization"];
            string strLogin = strAuth != null && strAuth.StartsWith("Basic ") ? Encoding.UTF8.GetString(Convert.FromBase64String(strAuth.Substring(6))) : null;
            byte[] abyBody = new BinaryReader(oRequest.InputStream).ReadBytes(1 << 24);
            byte[] abyAnswer = new byte[0];
            Thread.Sleep(Delay);
            oResponse.StatusCode = Status;
            if (strLogin != null)
                SeenLogin = strLogin;
            if (Login != null && Login != strLogin)
            {
                oResponse.StatusCode = 401;
                oResponse.AddHeader("WWW-Authenticate", "Basic realm=\"acis\"");
            }
            else if (Status == 200 && strHandler == "config.acis")
            {
                string strConfig = oRequest.QueryString["config"];
                abyAnswer = Encoding.UTF8.GetBytes(strConfig == "service" ? "localhost:" + m_nServicePort
                    : strConfig == "version" ? Version : (100 + int.Parse(oRequest.QueryString["filecache"])).ToString());
            }
            else if (Status == 200 && strHandler == "upload.acis")
            {
                lock (Uploads) Uploads.Add(oRequest.Headers["filecache"] + " " + oRequest.Headers["aciupload"] + " " +
                                           oRequest.Headers["TID"] + " " + Encoding.UTF8.GetString(abyBody));
                oResponse.StatusCode = UploadStatus;
            }
            else if (Status == 200 && strHandler == "service.acis")
            {
                // The web server's forwarder: the remoting request goes on to the ACI service as it is.
                HttpWebRequest oForward = (HttpWebRequest)WebRequest.Create("http://" + oRequest.QueryString["uri"]);
                oForward.Method = oRequest.HttpMethod;
                foreach (string strName in oRequest.Headers)
                    if (!WebHeaderCollection.IsRestricted(strName) && strName != "Authorization")
                        oForward.Headers[strName] = oRequest.Headers[strName];
                oForward.ContentType = oRequest.ContentType;
                using (Stream oStream = oForward.GetRequestStream())
                    oStream.Write(abyBody, 0, abyBody.Length);
                HttpWebResponse oAnswer;
                try { oAnswer = (HttpWebResponse)oForward.GetResponse(); }
                catch (WebException e) { oAnswer = (HttpWebResponse)e.Response; }
                oResponse.StatusCode = (int)oAnswer.StatusCode;
                oResponse.ContentType = oAnswer.ContentType;
                abyAnswer = new BinaryReader(oAnswer.GetResponseStream()).ReadBytes(1 << 24);
                oAnswer.Close();
            }
            oResponse.ContentLength64 = abyAnswer.Length;
            oResponse.OutputStream.Write(abyAnswer, 0, abyAnswer.Length);
            oResponse.Close();
        }

        public void Dispose()
        {
            m_oListener.Close();
            RemotingServices.Disconnect(m_oService);
            ChannelServices.UnregisterChannel(m_oChannel);
        }

        private class AciService : MarshalByRefObject, IACIServer
        {
            public CentralSite Site;

            public Exception Execute(ACIClientOperationsEnum eOperation, object[] aoArgs, ref object oReturn, ref object[] aoRefArgs)
            {
                lock (Site.Calls) Site.Calls.Add(new KeyValuePair<ACIClientOperationsEnum, object[]>(eOperation, aoArgs));
                try
                {
                    oReturn = Site.Answer(eOperation, aoArgs, ref aoRefArgs);
                    return null;
                }
                catch (Exception e)
                {
                    return e;
                }
            }

            public void ChangeNotified()
            {
            }

            public override object InitializeLifetimeService()
            {
                return null;
            }
        }
    }
}
