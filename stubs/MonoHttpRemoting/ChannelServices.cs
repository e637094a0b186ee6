// Stands in, for the ACIS remote client (055, which compiles this file), for
// ChannelServices.GetChannelSinkProperties, whose dictionary Mono does not let a caller change (its
// setter throws NotSupportedException). It gives the properties of the proxy's transport (the
// stand-in in HttpChannel.cs), which that transport applies to each call. Every other member is the
// framework's.
using System.Collections;
using System.Runtime.Remoting.Channels;

namespace Galtarix.ACIS.Remote
{
    internal static class ChannelServices
    {
        public static IChannel GetChannel(string strName)
        {
            return global::System.Runtime.Remoting.Channels.ChannelServices.GetChannel(strName);
        }

        public static void RegisterChannel(IChannel oChannel, bool bEnsureSecurity)
        {
            global::System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(oChannel, bEnsureSecurity);
        }

        public static IDictionary GetChannelSinkProperties(object oProxy)
        {
            return (IDictionary)global::System.Runtime.Remoting.Channels.ChannelServices.GetChannelSinkProperties(oProxy)[HttpChannel.SinkPropertiesKey];
        }
    }
}
