using System;
using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// Methods called by the install program. 
	/// </summary>
	[ComVisible(false)]
	public interface IACIServerInstall
	{
		/// <summary>
		/// Start the transaction
		/// </summary>
		void BeginTransaction();

		/// <summary>
		/// Commit the transaction
		/// </summary>
		void CommitTransaction();

		/// <summary>
		/// Roll back the transaction
		/// </summary>
		void RollbackTransaction();

		/// <summary>
		/// Insert data into the database
		/// </summary>
		/// <param name="strSourceName"></param>
		/// <param name="oData"></param>
		void WriteAciData(string strSourceName, IACIProperties oData);

		/// <summary>
		/// Check that the count of table rows indicates successful insert operations
		/// </summary>
		/// <param name="strTableName"></param>
		/// <returns></returns>
		long TableRecordCount(string strTableName);

		/// <summary>
		/// Refresh the error log and return error properties not previously logged
		/// </summary>
		/// <returns>Array of properties</returns>
		string[] CheckServiceForErrors();

		/// <summary>
		/// Refresh the error log and return warning properties not previously logged
		/// </summary>
		/// <returns>Array of properties</returns>
		string[] CheckServiceForWarnings();
	}
}
