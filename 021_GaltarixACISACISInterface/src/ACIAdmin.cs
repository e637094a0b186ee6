/*
 * Reads the AC configuration XML and gathers Host, Protocol and Port from each child of the first
 * ACIS element under Services. It then queues a thread-pool task that connects to each service
 * over .NET remoting and calls ChangeNotified. The broadcast returns before any service is
 * contacted, and a failure for one service is swallowed so the remaining services are still tried.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.ACConfiguration;
using System.Collections.Generic;
using System.Xml;
using System.Threading;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Notifies the ACIS services listed in the AC configuration that relevant AC information has changed,
	/// so that they reload their critical data.
	/// </summary>
	[ComVisible(false)]
	public sealed class ACIAdmin
	// PUBLIC: admin
	{
		public ACIAdmin () {}
		
		private struct ACIServiceInfo
		{
			public string Host;
			public string Protocol;
			public string Port;
		}

		/// <summary>
		/// Perform the broadcast
		/// </summary>
		public static void BroadcastChangeNotification ()
		// PUBLIC: admin
		{
			// read the configured ACIS services
			List<ACIServiceInfo> colServices = new List<ACIServiceInfo>();
			string strCfgData, strACLocalPath, strACServerPath;
			GetACPathFromRegistry(out strACServerPath, out strACLocalPath);
			IACConfig oConfig =  new ACConfig();
			oConfig.Initialize(strACServerPath, strACLocalPath);
			strCfgData = oConfig.Read();
			oConfig = null;
			XmlDocument xmlDom = new XmlDocument();
			xmlDom.LoadXml(strCfgData);
			XmlNodeList xnList;
			XmlNodeList xnChildList;
			xnList = xmlDom.GetElementsByTagName("Services");
			// With no Services element the list stays empty and the queued work does nothing.
			if (xnList[0] != null)
			{
				xnList = xnList[0].SelectNodes("ACIS");
				if (xnList.Count < 1)
					return;
				xnChildList = xnList[0].ChildNodes;
				if ((xnChildList == null) || (xnChildList.Count < 1))
					return;
				// Each child is expected to carry all three attributes; a missing one makes the
				// Value read throw before anything is queued.
				for (int ix = 0; ix < xnChildList.Count; ++ix)
				{
					ACIServiceInfo acis = new ACIServiceInfo();
					acis.Host = xnChildList[ix].Attributes["Host"].Value;
					acis.Protocol  = xnChildList[ix].Attributes["Protocol"].Value;
					acis.Port = xnChildList[ix].Attributes["Port"].Value;
					colServices.Add(acis);
				}
			}

			// The delegate captures colServices, which is complete by this point.
			ThreadPool.QueueUserWorkItem(delegate
			{
				for(int i = 0; i < colServices.Count; i++)
				{
					try
					{
						String url = "http://" + colServices[i].Host + ":" + colServices[i].Port;
						IACIServer server = (IACIServer)System.Runtime.Remoting.RemotingServices.Connect(typeof(IACIServer), url +"/IACIServer");
						server.ChangeNotified();
					}
					catch
					{
						// do nothing
					}
				}
			});
		}

		private static void GetACPathFromRegistry (out string strACServerPath, out string strACLocalPath)
		{
            strACServerPath = AscentInfo.ServerPath;
            strACLocalPath = AscentInfo.LocalPath;
		}
	
	}
}
