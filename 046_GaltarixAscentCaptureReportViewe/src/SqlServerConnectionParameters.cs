/*
 * Builds the SQL Server ODBC connection string from the stored configuration, choosing a
 * Windows-authenticated or SQL-login form by the config's SqlAuthentication flag.
 */
using System;
using System.Windows.Forms;
using Galtarix.DorvolinDb;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Database connection properties for Microsoft SQL Server.
	/// </summary>
	public class SqlServerConnectionParameters : ConnectionParameters
	{
		private const string csm_strOdbcConnectionStringFormat = "Driver={0};Server={1};Database={2};Uid={3}";
		private const string csm_strOdbcTrustedConnectionStringFormat = "Driver={0};Server={1};Database={2};Trusted_Connection=Yes";
		private const string csm_strOdbcDriverName = "{SQL Server}";

		/// <summary>
		/// Initializes the connection with credentials loaded from DorvolinConfig.
		/// </summary>
		public SqlServerConnectionParameters(DorvolinConfig oConfig) : base(oConfig)
		{
			// The base class also turns this flag into the Trusted_Connection logon value (1 or 0)
			// and the SSO Enabled property.
			m_bIntegratedSecurity = !oConfig.SqlAuthentication;
			if (m_bIntegratedSecurity)
			{
				m_strConnectionString = String.Format(csm_strOdbcTrustedConnectionStringFormat,
					csm_strOdbcDriverName, Server, Database);
			}
			else
			{
				// Only the user ID goes into the string; the base class passes the password
				// separately on the ConnectionInfo.
				m_strConnectionString = String.Format(csm_strOdbcConnectionStringFormat,
					csm_strOdbcDriverName, Server, Database, UserID);
			}
		}
	}
}
