using System;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.ServiceProcess;
using System.Resources;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;

namespace Galtarix.ACIS.ACISInterface
{
	///<summary>
	///Standard ACIS Server Interface Between .Net Implementation and the ACIS Server Adapter and Client Adapters.
	///</summary>
	[ComVisible(false)]
	public interface IACIServer
    // PUBLIC: version
	{
      ///<summary>
      ///Called by the remoting proxy to execute the ACIS request. The proxy
      ///handles assembling messages and verifying exceptional data.
      ///</summary>
      ///<returns>The exceptional return value if there was one.</returns>
      ///<param name="eOperation">The number assigned from the ACIS message sent from the client.</param> 
      ///<param name="oArgArray">[In] argument array.</param>
      ///<param name="oReturn">[Out, Retval] return.</param>
      ///<param name="oRefArgArray">[In, Out] argument array.</param>
      System.Exception Execute(ACIClientOperationsEnum eOperation,
        object[] oArgArray, ref object oReturn, ref object[] oRefArgArray);

		///<summary>
		///Called by a remote client that just did a replication
		///and wants the local server to reload its critical data.
		///</summary>
		void ChangeNotified();
	}
}
