using System;

namespace Galtarix.ACService
{
	/// <summary>
	/// The Interface that provides services and utillities to the IService object.
	/// </summary>
	public interface IServiceUtil
	{
		/// <summary>
		/// Creates an EventLog entry based on a Warning.
		/// </summary>
		/// <param name="strMessage">The Message to be placed in the EventLog</param>
		void WriteEventLogEntryWarning(String strMessage);
		
		/// <summary>
		/// Creates an EventLog entry based on an Error.
		/// </summary>
		/// <param name="strMessage">The Message to be placed in the EventLog</param>
		void WriteEventLogEntryError(String strMessage);
		
		/// <summary>
		/// Creates an EventLog entry based on Information.
		/// </summary>
		/// <param name="strMessage">The Message to be placed in the EventLog</param>
		void WriteEventLogEntryInfo(String strMessage);

		/// <summary>
		/// Write the specified log entry to the capture log.
		/// </summary>
		void WriteCaptureLogEntry(String strSource, int nLine, int nPkg, int nErr1, int nErr2, int nErr3, String strMsg1, String strMsg2, String strMsg3);
	}
}
