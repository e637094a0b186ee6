using Galtarix.DorvolinDb;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Class to build the DB2 connection parameters from the configuration.
	/// </summary>
	public sealed class Db2ConnectionParameters : ConnectionParameters
	{
		/// <summary>
		/// The fields are filled in order: driver, host, database, port.
		/// </summary>
		private const string csm_strOdbcConnectionStringFormat = "Driver={0};HostName={1};Database={2};Protocol=TCPIP;Port={3}";
		private const string csm_strOdbcDriverName = "{IBM DB2 ODBC DRIVER}";
		private const int csm_nPort = 50000;

		#region Constructor

		/// <summary>
		/// Constructor for the Db2ConnectionParameters class.
		/// </summary>
		/// <param name="oConfig">DorvolinConfig object holding the database configuration.</param>
		public Db2ConnectionParameters(DorvolinConfig oConfig) : base(oConfig) 
		{
			// Only user/password login is used for DB2 here, so integrated security is always
			// switched off.
			m_bIntegratedSecurity = false;			

			// Server and Database come from the base class, so the base constructor must have set
			// them before this line runs.
			m_strConnectionString = string.Format(csm_strOdbcConnectionStringFormat, csm_strOdbcDriverName, Server, Database, csm_nPort);
		}

		#endregion
	}
}
