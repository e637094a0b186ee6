using System;
using Galtarix.DorvolinDb;
using CrystalDecisions.ReportAppServer.DataDefModel;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Database connection properties.
	/// </summary>
	public abstract class ConnectionParameters
	{
		/// <summary>
		/// These keys name the attributes Crystal reads from a connection's property bag, so their
		/// spelling must match what the ODBC driver expects.
		/// </summary>
		protected const string csm_strConnectionLogonProperties = "QE_LogonProperties";
		protected const string csm_strConnectionDatabaseDll = "Database DLL";
		protected const string csm_strConnectionDatabaseName = "QE_DatabaseName";
		protected const string csm_strConnectionDatabaseType = "QE_DatabaseType";
		protected const string csm_strConnectionServerDescription = "QE_ServerDescription";
		protected const string csm_strConnectionSqlDb = "QE_SQLDB";
		protected const string csm_strConnectionSsoEnabled = "SSO Enabled";
		
		protected const string csm_strOdbcDll = "crdb_odbc.dll";
		protected const string csm_strOdbcType = "ODBC (RDO)";
		
		protected const string csm_strLogonConnectionString = "Connection String";
		protected const string csm_strLogonServer = "Server";
		protected const string csm_strLogonDatabase = "Database";
		protected const string csm_strLogonTrustedConnection = "Trusted_Connection";
		
		protected string m_strServer;
		protected string m_strDatabase;
		protected string m_strUserID;
		protected string m_strPassword;
		protected bool   m_bIntegratedSecurity;
		protected string m_strConnectionString;

		/// <summary>
		/// Database server name.
		/// </summary>
		public string Server
		{
			get { return m_strServer; }
		}

		/// <summary>
		/// Database name.
		/// </summary>
		public string Database
		{
			get { return m_strDatabase; }
		}

		/// <summary>
		/// User identifier.
		/// </summary>
		public string UserID
		{
			get { return m_strUserID; }
		}

		/// <summary>
		/// User password.
		/// </summary>
		public string Password
		{
			get { return m_strPassword; }
		}

		/// <summary>
		/// Gets whether integrated windows authentication should be used.
		/// </summary>
		public bool IsIntegratedSecurity
		{
			get { return m_bIntegratedSecurity; }
		}

		/// <summary>
		/// Connection string for ODBC connections.
		/// </summary>
		public string ConnectionString
		{
			get { return m_strConnectionString; }
		}

		/// <summary>
		/// Initializes the connection with credentials loaded from DorvolinConfig.
		/// </summary>
		protected ConnectionParameters(DorvolinConfig oConfig)
		{
			// Only the common credentials are set here; each subclass must set
			// m_bIntegratedSecurity and m_strConnectionString in its own constructor.
			m_strServer = oConfig.DatabaseServer;
			m_strDatabase = oConfig.DatabaseName;
			m_strUserID = oConfig.UserID;
			m_strPassword = oConfig.UserPassword;
		}

		/// <summary>
		/// Loads the connection parameters based on the current system configuration.
		/// </summary>
		/// <param name="oConfig">The DBMS configuration.</param>
		/// <returns>Database specific connection properties.</returns>
		public static ConnectionParameters CreateConnectionParameters(DorvolinConfig oConfig)
		{
			// The checks run in this order, so SQL Server wins if more than one flag is set.
			if (oConfig.IsDBMSSqlServer)
				return new SqlServerConnectionParameters(oConfig);
			else if (oConfig.IsDBMSIbmDb2)
				return new Db2ConnectionParameters(oConfig);
			else if (oConfig.IsDBMSOracle)
				return new OracleConnectionParameters(oConfig);
			
			// Any other DBMS value ends here, and the configured name goes into the message.
			string strError = ReportViewerRes.LoadString("InvalidDbms");
			strError = String.Format(strError, oConfig.DBMS);
			throw new DbmsException(strError);
		}

		/// <summary>
		/// Creates a <c>ConnectionInfos</c> object for making the ODBC connection.
		/// </summary>
		public ConnectionInfos CreateConnectionInfos()
		{
			PropertyBag oConnectionProperties = CreateConnectionPropertyBag();
			
			// A single connection entry carries the shared attributes plus the user name and
			// password.
			ConnectionInfo oConnection = new ConnectionInfoClass();
			oConnection.Attributes = oConnectionProperties;
			oConnection.UserName = this.UserID;
			oConnection.Password = this.Password;
			
			ConnectionInfos oConnectionInfos = new ConnectionInfosClass();
			oConnectionInfos.Add(oConnection);
			return oConnectionInfos;
		}
		

		/// <summary>
		/// Creates PropertyBag objects for ODBC connections.
		/// </summary>
		public PropertyBag CreateConnectionPropertyBag()
		{
			PropertyBag oLogonProperties = CreateLogonPropertyBag();
			
			PropertyBag oConnectionProperties = new PropertyBagClass();
			// Every DBMS goes through the ODBC driver; only the logon connection string differs
			// between subclasses.
			oConnectionProperties.Add(csm_strConnectionDatabaseDll, csm_strOdbcDll); // "crdb_odbc.dll"
			oConnectionProperties.Add(csm_strConnectionDatabaseName, Database);
			oConnectionProperties.Add(csm_strConnectionDatabaseType, csm_strOdbcType); // "ODBC (RDO)"
			oConnectionProperties.Add(csm_strConnectionLogonProperties, oLogonProperties);
			oConnectionProperties.Add(csm_strConnectionServerDescription, Server);
			// QE_SQLDB is always true, whatever the DBMS.
			oConnectionProperties.Add(csm_strConnectionSqlDb, true);
			// SSO and Trusted_Connection both follow IsIntegratedSecurity, so they always agree.
			oConnectionProperties.Add(csm_strConnectionSsoEnabled, IsIntegratedSecurity);

			return oConnectionProperties;
		}


		/// <summary>
		/// Creates logon PropertyBag objects for ODBC connections.
		/// </summary>
		private PropertyBag CreateLogonPropertyBag()
		{
			PropertyBag oLogonProperties = new PropertyBagClass();
			oLogonProperties.Add(csm_strLogonConnectionString, this.ConnectionString);
			// Trusted_Connection is stored as 1 or 0, not as a bool.
			oLogonProperties.Add(csm_strLogonTrustedConnection, IsIntegratedSecurity ? 1 : 0);
			return oLogonProperties;
		}
	}
}
