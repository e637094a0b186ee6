// Stands in, for the ACIS remote client (055) and install helper (002), which compile this file,
// for the client transport of Mono's HTTP remoting channel, which falls short twice: it takes
// credentials and timeout from the channel only, never from a proxy's sink properties, and it keeps
// a response's connection until the response is read to its end, which the binary formatter never
// does, so after two calls to a server every further call waits for a connection. This channel is
// Mono's with its own transport: each call is one HTTP POST to the proxy's URL with the proxy's
// credentials, preauthentication, timeout and client certificates, and the answer is read whole.
using System;
using System.Collections;
using System.IO;
using System.Net;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Messaging;
using System.Security.Cryptography.X509Certificates;

namespace Galtarix.ACIS.Remote
{
    internal class HttpChannel : global::System.Runtime.Remoting.Channels.Http.HttpChannel
    {
        /// <summary>The key under which a transport's properties hold themselves (see ChannelServices).</summary>
        internal const string SinkPropertiesKey = "Galtarix.SinkProperties";

        public HttpChannel(IDictionary oProperties, IClientChannelSinkProvider oClientSinkProvider, IServerChannelSinkProvider oServerSinkProvider)
            : base(oProperties, Append(oClientSinkProvider), oServerSinkProvider)
        {
        }

        // The transport goes last; the one Mono's channel adds after it is never asked for a sink.
        // The formatter goes behind a first sink whose properties are the transport's, as Mono's
        // formatter has none, and Mono cannot read a proxy's properties past a sink without any.
        private static IClientChannelSinkProvider Append(IClientChannelSinkProvider oFirst)
        {
            IClientChannelSinkProvider oLast = oFirst;
            while (oLast.Next != null)
                oLast = oLast.Next;
            oLast.Next = new Transport();
            return new First { Next = oFirst };
        }

        private class First : IClientChannelSinkProvider, IMessageSink, IClientChannelSink
        {
            private IMessageSink m_oFormatter;

            public IClientChannelSinkProvider Next { get; set; }

            public IClientChannelSink CreateSink(IChannelSender oChannel, string strUrl, object oRemoteChannelData)
            {
                return new First { m_oFormatter = (IMessageSink)Next.CreateSink(oChannel, strUrl, oRemoteChannelData) };
            }

            public IMessage SyncProcessMessage(IMessage oMsg)
            {
                return m_oFormatter.SyncProcessMessage(oMsg);
            }

            public IMessageCtrl AsyncProcessMessage(IMessage oMsg, IMessageSink oReplySink)
            {
                return m_oFormatter.AsyncProcessMessage(oMsg, oReplySink);
            }

            public IMessageSink NextSink
            {
                get { return m_oFormatter.NextSink; }
            }

            public IClientChannelSink NextChannelSink
            {
                get { return (IClientChannelSink)m_oFormatter; }
            }

            public IDictionary Properties
            {
                get
                {
                    IClientChannelSink oSink = NextChannelSink;
                    while (!(oSink is Transport))
                        oSink = oSink.NextChannelSink;
                    return oSink.Properties;
                }
            }

            public void ProcessMessage(IMessage oMsg, ITransportHeaders oRequestHeaders, Stream oRequestStream,
                                       out ITransportHeaders oResponseHeaders, out Stream oResponseStream)
            {
                NextChannelSink.ProcessMessage(oMsg, oRequestHeaders, oRequestStream, out oResponseHeaders, out oResponseStream);
            }

            public void AsyncProcessRequest(IClientChannelSinkStack oSinkStack, IMessage oMsg, ITransportHeaders oHeaders, Stream oStream)
            {
                NextChannelSink.AsyncProcessRequest(oSinkStack, oMsg, oHeaders, oStream);
            }

            public void AsyncProcessResponse(IClientResponseChannelSinkStack oSinkStack, object oState, ITransportHeaders oHeaders, Stream oStream)
            {
                NextChannelSink.AsyncProcessResponse(oSinkStack, oState, oHeaders, oStream);
            }

            public Stream GetRequestStream(IMessage oMsg, ITransportHeaders oHeaders)
            {
                return NextChannelSink.GetRequestStream(oMsg, oHeaders);
            }
        }

        private class Transport : IClientChannelSinkProvider, IClientChannelSink
        {
            private readonly Hashtable m_oProperties = new Hashtable();
            private string m_strUrl;

            public IClientChannelSinkProvider Next { get; set; }

            public IClientChannelSink CreateSink(IChannelSender oChannel, string strUrl, object oRemoteChannelData)
            {
                Transport oSink = new Transport { m_strUrl = strUrl };
                oSink.m_oProperties[SinkPropertiesKey] = oSink.m_oProperties;
                return oSink;
            }

            public void ProcessMessage(IMessage oMsg, ITransportHeaders oRequestHeaders, Stream oRequestStream,
                                       out ITransportHeaders oResponseHeaders, out Stream oResponseStream)
            {
                HttpWebRequest oRequest = (HttpWebRequest)WebRequest.Create(m_strUrl);
                oRequest.Method = "POST";
                foreach (DictionaryEntry oHeader in oRequestHeaders)
                {
                    string strName = (string)oHeader.Key;
                    if (strName == "Content-Type")
                        oRequest.ContentType = (string)oHeader.Value;
                    else if (!strName.StartsWith("__"))
                        oRequest.Headers[strName] = oHeader.Value.ToString();
                }
                oRequest.Credentials = m_oProperties["credentials"] as ICredentials;
                oRequest.PreAuthenticate = Convert.ToBoolean(m_oProperties["preauthenticate"]);
                if (m_oProperties["timeout"] != null)
                    oRequest.Timeout = Convert.ToInt32(m_oProperties["timeout"]);
                if (m_oProperties["clientcertificates"] != null)
                    oRequest.ClientCertificates.AddRange((X509CertificateCollection)m_oProperties["clientcertificates"]);
                using (Stream oStream = oRequest.GetRequestStream())
                    oRequestStream.CopyTo(oStream);

                HttpWebResponse oResponse;
                try
                {
                    oResponse = (HttpWebResponse)oRequest.GetResponse();
                }
                catch (WebException e)
                {
                    // A remoting fault comes as status 500 with the serialized exception.
                    oResponse = e.Response as HttpWebResponse;
                    if (oResponse == null || oResponse.StatusCode != HttpStatusCode.InternalServerError)
                        throw;
                }
                using (oResponse)
                {
                    oResponseHeaders = new TransportHeaders();
                    foreach (string strName in oResponse.Headers)
                        oResponseHeaders[strName] = oResponse.Headers[strName];
                    MemoryStream oWhole = new MemoryStream();
                    using (Stream oStream = oResponse.GetResponseStream())
                        oStream.CopyTo(oWhole);
                    oWhole.Position = 0;
                    oResponseStream = oWhole;
                }
            }

            public void AsyncProcessRequest(IClientChannelSinkStack oSinkStack, IMessage oMsg, ITransportHeaders oHeaders, Stream oStream)
            {
                // The client makes synchronous calls only.
                throw new NotSupportedException();
            }

            public void AsyncProcessResponse(IClientResponseChannelSinkStack oSinkStack, object oState, ITransportHeaders oHeaders, Stream oStream)
            {
                throw new NotSupportedException();
            }

            public Stream GetRequestStream(IMessage oMsg, ITransportHeaders oHeaders)
            {
                return null;
            }

            public IClientChannelSink NextChannelSink
            {
                get { return null; }
            }

            public IDictionary Properties
            {
                get { return m_oProperties; }
            }
        }
    }
}
