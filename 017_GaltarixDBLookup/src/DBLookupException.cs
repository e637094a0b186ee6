/*
 * Exception type for lookup errors. The error-number constructor fetches its message from
 * DBLookupRes by that number, while the other wraps an existing exception, both under the DBLMgr
 * module ID.
 */
using System;
using Galtarix.RENLETEC.Error;

namespace Galtarix.DBLookup
{
	/// <summary>
	/// Summary description for DBLookupException
	/// </summary>
	[Serializable()]
	[CLSCompliantAttribute(true)]
	public class DBLookupException : DorvolinException
	{
		#region Constructors

		public DBLookupException(object oSource, ErrorsENUM eErrorNum)
			: base(DBLookupRes.cm_strModuleID, (int) eErrorNum, (new DBLookupRes()).GetString((int) eErrorNum))
		{
		}

		public DBLookupException(Exception oException)
			: base(DBLookupRes.cm_strModuleID, oException)
		{
		}

		#endregion

		#region ErrorsENUM

		/// <summary>
		/// Each value is cast to int and used both as the error number and as the resource key for
		/// the message text.
		/// </summary>
		public enum ErrorsENUM : int
		{
			DatabaseConnectionFailure	= 1000,
			UndefinedConnectionType		= 1001,
			ChecksumError				= 1002,
			UninitializedCallError		= 1003
		}

		#endregion
	}
}
