// Stand-in for the internet server's web part, forward.dll (the web server's forwarder in front of
// the ACI Service), which is not in this repository. No web server is here: the ACI Service
// (ACISrvc) serves these handlers itself under http://<host>:<port>/acis/, at the port that ACConfig
// names for it (Services/ACIS/Service Key="ACIS\ACI Service", as InstSvc enters it). config.acis:
// ?config=service the ACI service ("host:port"), version, cache&filecache=N the number of upload
// folder N, write a file written into each upload folder and deleted. upload.acis: a POST whose
// headers (filecache upload|delete, aciupload N, TID) keep its body as the file TID of upload folder
// N, or delete the folder TID. service.acis?uri=host:port/IACIServer: the remoting call, passed on
// to the ACI service. The upload folders are ACConfig's ACIServer children with a Number and a Path.
// The installer (002) loads Config by reflection from <InstallPath>\bin\web\bin\forward.dll.
using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Xml;

namespace Galtarix.ACIS.IISForwarder
{
    /// <summary>The forwarder's settings, read from ACConfig at each call.</summary>
    public class Config
    {
        private static DataElement ACConfig()
        {
            ACConfig oConfig = new ACConfig();
            oConfig.Initialize(null, null);
            DataElement oRoot = new DataElement();
            oRoot.SetXmlString(oConfig.Read());
            return oRoot;
        }

        /// <summary>The ACI service, "host:port": the first that ACConfig names. The installer's upload list changes nothing.</summary>
        public object GetACIService(SortedList oUploads)
        {
            DataElement oService = ACConfig().FindSingleChildElementByName(@"Services/ACIS/Service[@Key='ACIS\ACI Service']");
            if (oService.IsNull())
                throw new InvalidOperationException(@"ACConfig names no ACI service (Services/ACIS/Service Key=""ACIS\ACI Service"").");
            return oService.GetStringAttribute("Host") + ":" + oService.GetStringAttribute("Port");
        }

        /// <summary>The handlers run only in front of an ACI service: without one in ACConfig this throws.</summary>
        public void IsExecutable()
        {
            GetACIService(null);
        }

        /// <summary>The upload folders: number, path.</summary>
        public SortedList Uploads()
        {
            SortedList oUploads = new SortedList();
            foreach (DataElement oUpload in ACConfig().FindAllChildElementsByName("ACIServer/*[@Number]"))
                oUploads.Add(oUpload.GetIntAttribute("Number"), oUpload.GetStringAttribute("Path"));
            return oUploads;
        }
    }

    /// <summary>The handlers under /acis/ at a port; each request refused is told to the ACI service as a warning.</summary>
    public sealed class Forwarder : IDisposable
    {
        private readonly HttpListener m_oListener = new HttpListener();
        private readonly Action<string> m_fnWarning;

        public Forwarder(int nPort, Action<string> fnWarning)
        {
            m_fnWarning = fnWarning;
            m_oListener.Prefixes.Add("http://*:" + nPort + "/acis/");
            m_oListener.Start();
            new Thread(Listen) { IsBackground = true }.Start();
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
            byte[] abyAnswer = new byte[0];
            try
            {
                switch (oRequest.Url.AbsolutePath.Substring("/acis/".Length))
                {
                    case "config.acis":
                        abyAnswer = Encoding.UTF8.GetBytes(ConfigAnswer(oRequest.QueryString));
                        break;
                    case "upload.acis":
                        Upload(oRequest);
                        break;
                    case "service.acis":
                        abyAnswer = Forward(oRequest, oResponse);
                        break;
                    default:
                        throw new Refusal(HttpStatusCode.NotFound, "There is no handler " + oRequest.Url.AbsolutePath + ".");
                }
            }
            catch (Exception e)
            {
                oResponse.StatusCode = (int)(e is Refusal ? ((Refusal)e).Status : HttpStatusCode.InternalServerError);
                abyAnswer = Encoding.UTF8.GetBytes(e.Message);
                m_fnWarning(oRequest.HttpMethod + " " + oRequest.Url.PathAndQuery + ": " + e.Message);
            }
            oResponse.ContentLength64 = abyAnswer.Length;
            oResponse.OutputStream.Write(abyAnswer, 0, abyAnswer.Length);
            oResponse.Close();
        }

        private static string ConfigAnswer(NameValueCollection oQuery)
        {
            Config oConfig = new Config();
            switch (oQuery["config"])
            {
                case "service":
                    try
                    {
                        return (string)oConfig.GetACIService(null);
                    }
                    catch (InvalidOperationException e)
                    {
                        throw new Refusal(HttpStatusCode.ServiceUnavailable, e.Message);
                    }
                case "version":
                    return "ACIComponent version:" + typeof(Config).Assembly.GetName().Version;
                case "cache":
                    UploadFolder(oQuery["filecache"]);
                    return oQuery["filecache"];
                case "write":
                    StringBuilder oAnswer = new StringBuilder();
                    foreach (DictionaryEntry oUpload in oConfig.Uploads())
                    {
                        string strFile = Path.Combine((string)oUpload.Value, "write-check-" + Guid.NewGuid().ToString("N"));
                        string strResult = "written";
                        try
                        {
                            File.WriteAllText(strFile, strFile);
                            File.Delete(strFile);
                        }
                        catch (Exception e)
                        {
                            strResult = e.Message;
                        }
                        oAnswer.AppendLine(oUpload.Key + " " + oUpload.Value + ": " + strResult);
                    }
                    return oAnswer.ToString();
                default:
                    throw new Refusal(HttpStatusCode.BadRequest, "There is no configuration value " + oQuery["config"] + ".");
            }
        }

        private static string UploadFolder(string strNumber)
        {
            string strFolder = (string)new Config().Uploads()[int.Parse(strNumber)];
            if (strFolder == null)
                throw new Refusal(HttpStatusCode.NotFound, "There is no upload folder " + strNumber + ".");
            return strFolder;
        }

        private static void Upload(HttpListenerRequest oRequest)
        {
            if (oRequest.HttpMethod != "POST")
                throw new Refusal(HttpStatusCode.MethodNotAllowed, "Uploads are posted.");
            string strTarget = Path.Combine(UploadFolder(oRequest.Headers["aciupload"]), oRequest.Headers["TID"].Replace('/', Path.DirectorySeparatorChar));
            switch (oRequest.Headers["filecache"])
            {
                case "upload":
                    Directory.CreateDirectory(Path.GetDirectoryName(strTarget));
                    using (FileStream oFile = File.Create(strTarget))
                        oRequest.InputStream.CopyTo(oFile);
                    break;
                case "delete":
                    if (!Directory.Exists(strTarget))
                        throw new Refusal(HttpStatusCode.NotFound, "There is no upload " + oRequest.Headers["TID"] + ".");
                    Directory.Delete(strTarget, true);
                    break;
                default:
                    throw new Refusal(HttpStatusCode.BadRequest, "The header filecache is upload or delete.");
            }
        }

        /// <summary>The remoting call goes on to the ACI service as it came; its answer comes back as it is.</summary>
        private static byte[] Forward(HttpListenerRequest oRequest, HttpListenerResponse oResponse)
        {
            HttpWebRequest oForward = (HttpWebRequest)WebRequest.Create("http://" + oRequest.QueryString["uri"]);
            oForward.Method = oRequest.HttpMethod;
            oForward.ContentType = oRequest.ContentType;
            foreach (string strName in oRequest.Headers)
                if (!WebHeaderCollection.IsRestricted(strName) && strName != "Authorization")
                    oForward.Headers[strName] = oRequest.Headers[strName];
            using (Stream oStream = oForward.GetRequestStream())
                oRequest.InputStream.CopyTo(oStream);
            HttpWebResponse oAnswer;
            try
            {
                oAnswer = (HttpWebResponse)oForward.GetResponse();
            }
            catch (WebException e) when (e.Response != null)
            {
                oAnswer = (HttpWebResponse)e.Response;
            }
            using (oAnswer)
            {
                oResponse.StatusCode = (int)oAnswer.StatusCode;
                oResponse.ContentType = oAnswer.ContentType;
                MemoryStream oBody = new MemoryStream();
                oAnswer.GetResponseStream().CopyTo(oBody);
                return oBody.ToArray();
            }
        }

        public void Dispose()
        {
            m_oListener.Close();
        }

        private sealed class Refusal : Exception
        {
            public readonly HttpStatusCode Status;

            public Refusal(HttpStatusCode eStatus, string strMessage) : base(strMessage)
            {
                Status = eStatus;
            }
        }
    }
}
