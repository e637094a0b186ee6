/*
 * Resource manager keyed by this class's full type name; error messages and resource 1004,
 * formatted with a data source name, are read through it.
 */
using Galtarix.RENLETEC.Error;

namespace Galtarix.DBLookup
{
	internal class DBLookupRes	: DorvolinResourceManager
	{
		#region Constructor

		public DBLookupRes()
			:	base(typeof(DBLookupRes).FullName)
		{
		}

		#endregion
		#region Properties

		internal static string cm_strModuleID = "DBLMgr";

		#endregion
		#region Methods

		internal static string GetFormattedTextForDataSourcename(string strDSN)
		{
			return (new DBLookupRes()).GetFormattedString(1004, strDSN);
		}

		#endregion
	}
}
