using System;
using Galtarix.DorvolinDb;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Database connection properties for Oracle
	/// </summary>
	public sealed class OracleConnectionParameters : ConnectionParameters
	{
		private const string csm_strOdbcConnectionStringFormat = "Driver={0};Server={1};";
		private const string csm_strOdbcDriverName = "{Microsoft ODBC for Oracle}";
		
		/// <summary>
		/// Initializes the connection with credentials loaded from DorvolinConfig.
		/// </summary>
		public OracleConnectionParameters(DorvolinConfig oConfig) : base(oConfig)
		{
			// Oracle always logs on with the user ID and password.
			m_bIntegratedSecurity = false;
			
			// The Oracle string has only a driver and a server, so the database name travels only
			// in the connection property bag.
			m_strConnectionString = String.Format(csm_strOdbcConnectionStringFormat,
				csm_strOdbcDriverName, Server);
		}
	}
}
