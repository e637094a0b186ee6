// Stands in, for the ACIS install helper (002, which compiles this file with HttpChannel.cs), for
// the two remoting calls it makes where Mono falls short as for 055 (see ChannelServices.cs and
// HttpChannel.cs): RemotingServices.Connect first registers the stand-in HTTP channel, which the
// helper does not register itself, so that its proxies get the stand-in's transport; and
// ChannelServices.GetChannelSinkProperties gives that transport's properties, which can be set.
using System;
using System.Collections;
using System.Runtime.Remoting.Channels;
using Galtarix.ACIS.Remote;

namespace Galtarix.ACIS.AciInstallHelper
{
    internal static class RemotingServices
    {
        public static object Connect(Type oType, string strUrl)
        {
            if (global::System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") == null)
                global::System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(new HttpChannel(null, new BinaryClientFormatterSinkProvider(), null), false);
            return global::System.Runtime.Remoting.RemotingServices.Connect(oType, strUrl);
        }
    }

    internal static class ChannelServices
    {
        public static IDictionary GetChannelSinkProperties(object oProxy)
        {
            return (IDictionary)global::System.Runtime.Remoting.Channels.ChannelServices.GetChannelSinkProperties(oProxy)[HttpChannel.SinkPropertiesKey];
        }
    }
}
