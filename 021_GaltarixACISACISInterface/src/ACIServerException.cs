using System;
using System.Runtime.Remoting;
using System.Runtime.Serialization;

namespace Galtarix.ACIS.ACISInterface
{
	#region Error Class

	/// <summary>
	///Error class to be inherited by all business rule components
	///</summary>
	[Serializable]
	public class ACIServerException : Galtarix.RENLETEC.Error.DorvolinException, ISerializable
	// PUBLIC: exception
	{	
		#region Module Constant:		

		/// <summary>
		///Module constant for Ascent Capture Interface Server exceptions.
		///</summary>
		private const string cm_strACISModule = "ACISV" ;
		
		#endregion   // Module Constants

		#region Private Member Variables
		private string m_strStack;
		#endregion

		#region Constructor for Exceptions

		protected ACIServerException(SerializationInfo oInfo, StreamingContext oContext) 
			: base (oInfo, oContext)
		{
			// The saved stack text is read back under the same key that GetObjectData writes.
			m_strStack = (string)oInfo.GetString("m_strStack");
		}

		public override void GetObjectData(SerializationInfo oInfo, StreamingContext oContext)
		{
			base.GetObjectData(oInfo, oContext);
			oInfo.AddValue("m_strStack", this.m_strStack);
		}
		
		/// <summary>
		/// Create an ACIExeption based on a preexisting exception
		/// </summary>
		/// <param name="oException">Original Exception</param>
		/// <param name="strMessage">Message</param>
		/// <param name="oArgArray">Arguments</param>
		public ACIServerException (Exception oException, string strMessage
			, object[] oArgArray )
			: base (cm_strACISModule, oException.Source, 0, strMessage, oArgArray)
		{
			// An inner DorvolinException keeps its own error code; any other exception falls back to
			// this exception's HResult.
			if ( oException is Galtarix.RENLETEC.Error.DorvolinException )
				m_nError = ((Galtarix.RENLETEC.Error.DorvolinException)oException).Error;
			else
				m_nError = HResult;

			m_strStack = oException.StackTrace;
		}


		/// <summary>
		/// Prepend error stack from original exception so it is not lost
		/// </summary>
		public override string StackTrace
		{ get 
		  { string st = base.StackTrace;
			// With no stack of its own the inner stack is returned; otherwise the inner stack is
			// put in front, unless it already appears, so it never shows up twice.
			if (st == null)
				st = m_strStack;
			else if (m_strStack != null && st.IndexOf(m_strStack) < 0)
				st = m_strStack + Environment.NewLine + st;

			return st;
		  }
		}

		#endregion
	}


	#endregion  // Error Class
}
