/*
 * Adapts the base data provider to IBM DB2 by returning the DB2 client assembly and creating DB2
 * connections and parameters as generic System.Data objects.
 */
using Galtarix.DorvolinDb;
using Galtarix.AlmeLia;

namespace Galtarix.AlmeLia
{
	public class DataProvider : global::Galtarix.DorvolinDb.DataProvider
	{
		public override System.Reflection.Assembly Assembly
		{
			get
			{
				return System.Reflection.Assembly.GetAssembly(typeof(IBM.Data.DB2.DB2Connection));
			}
		}

		public override bool IsSupportedDataProviderVersion
		{
			get
			{
				// Support is decided by the inherited check, given the fixed version string and
				// the IbmDb2 application setting.
				return CheckSupportedDataProviderVersion("9.0.0.2", AppSettings.IbmDb2);
			}
		}
		
		public override System.Data.IDbConnection CreateConnection()
		{
			return new IBM.Data.DB2.DB2Connection();
		}
		
		public override System.Data.IDbDataParameter CreateParameter()
		{
			return new IBM.Data.DB2.DB2Parameter();
		}
	}
}
