/*
 * Hosts one SALicInterface for the life of the process. The constructor initializes it, opens a
 * TCP channel and publishes the object on it. Dispose undoes these steps in reverse order and then
 * shuts the server down, and Main's using block makes that happen on exit.
 */
using System;
using System.Collections;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Threading;
using ACLicInf;
using Microsoft.Win32;

namespace Galtarix.SAL.Server
{
    /// <summary>
    /// The licence server's start: Init, publish over .NET Remoting on the legacy port as
    /// tcp://host:port/SALicInterface, Shutdown on exit (Ctrl+C). The start takes the port from the
    /// clients' setting ServerPort (HKLM\SOFTWARE\Galtarix\SALicClient, default 2424).
    /// </summary>
    public sealed class SALicServerHost : IDisposable
    {
        public const string ObjectUri = "SALicInterface";

        internal readonly SALicInterface Server = new SALicInterface();
        private readonly TcpChannel m_Channel;

        public SALicServerHost(SALicSvrOptions oOptions)
        {
            Server.Init(oOptions.ServerType == eSALicSvrType.Standalone, oOptions.MaxSessionsNonEnterprise);
            // RegisterChannel refuses a second channel with the same name. Putting the port in the
            // name, as SALicInterface2424 for port 2424, lets channels on different ports coexist.
            m_Channel = new TcpChannel(new Hashtable { { "port", oOptions.LegacyServerPort }, { "name", ObjectUri + oOptions.LegacyServerPort } }, null, null);
            ChannelServices.RegisterChannel(m_Channel, false);
            RemotingServices.Marshal(Server, ObjectUri, typeof(ILicInterface));
        }

        public void Dispose()
        {
            RemotingServices.Disconnect(Server);
            ChannelServices.UnregisterChannel(m_Channel);
            Server.Shutdown();
        }

        private static void Main()
        {
            SALicSvrOptions oOptions = new SALicSvrOptions();
            // Registry.GetValue gives null here when the key or the value is missing, so the port
            // already in the options is kept. A stored string or DWORD is converted to an int.
            oOptions.LegacyServerPort = Convert.ToInt32(Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Galtarix\SALicClient", "ServerPort", null) ?? oOptions.LegacyServerPort);
            using (new SALicServerHost(oOptions))
            {
                ManualResetEvent oExit = new ManualResetEvent(false);
                // Cancelling the event stops Ctrl+C from ending the process at once. The wait then
                // ends and the using block disposes the host before Main returns.
                Console.CancelKeyPress += (sender, e) => { e.Cancel = true; oExit.Set(); };
                Console.WriteLine("Licence server listening on port {0}; Ctrl+C stops it.", oOptions.LegacyServerPort);
                oExit.WaitOne();
            }
        }
    }
}
