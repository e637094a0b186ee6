/*
 * Runs single-key lookups against an OLE DB file database or an ODBC data source and returns the
 * matching rows as a Result XML string. The constructor reads the Database, Table, Columns and
 * optional RuntimeParameter elements of the configuration XML, builds a provider-specific
 * connection string, opens the connection once to learn the identifier quote and, for generated
 * queries, once more to learn the match column's data type. Lookup opens the shared connection,
 * converts the index value to that type, runs the command with one positional parameter and closes
 * the connection in a finally block. ConvertDataReaderToXml writes numbers with a period decimal
 * separator and no group separator.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Data.Odbc;
using System.Data.SqlClient;
using System.Data.Common;
using System.Text.RegularExpressions;
using System.Text;
using System.Globalization;
using Galtarix.RENLETEC.Xml;
using Galtarix.RENLETEC.Error;

namespace Galtarix.DBLookup
{
	/// <summary>
	/// Oledb Lookup interface
	/// </summary>
	internal class OdbcDbLookup
	{
		/// <summary>
		/// Set by database type in the constructor; connections, commands and parameters are all
		/// created through it, so both providers share one code path.
		/// </summary>
		private DbProviderFactory dbFactory;

		/// <summary>
		/// One connection serves every call; each method that opens it closes it in finally, so it
		/// stays closed between calls.
		/// </summary>
		private DbConnection	dbConnection;

		private string			m_strDataSource;

		/// <summary>
		/// Values match the numeric Type attribute; any other number reaches the constructor's
		/// default case and throws UndefinedConnectionType.
		/// </summary>
		private enum DorvolinDbType :int
		{
			DorvolinDbTypeAccess			= 1,
			DorvolinDbTypeODBC			= 2
		}

		private DorvolinDbType	m_databaseType;

		private string		m_strTableName		=	string.Empty;
		private string		m_strMatchColumn	=	string.Empty;
		/// <summary>
		/// True when RuntimeParameter supplies CommandText; Lookup then runs that text unchanged
		/// instead of appending " = ?".
		/// </summary>
		private bool		m_bUserDefinedCommand;
		/// <summary>
		/// A .NET type name such as "System.Int32" that FormatForDataType switches on; it stays
		/// empty if the schema has no matching column, and the value is then passed as a string.
		/// </summary>
		private string		m_strColumnDataType	=	string.Empty;
		private string		m_strIdentifierQuote;

		/// <summary>
		/// For generated queries this ends with "WHERE &lt;match column&gt;", left open so Lookup
		/// can append " = ?" or " IS NULL".
		/// </summary>
		private string	m_strCommandText;

		private const string	cm_strInit		= "<encryption-key>";
		private const int		cm_nEncrypt		= 1;
		private const int		cm_nDecrypt		= 0;

		private const string	cm_strModuleID	= "DBLMgr";

		/// <summary>
		/// Appended to an open WHERE clause when a numeric or date index value is empty, giving
		/// "WHERE col IS NULL".
		/// </summary>
		private const string	cm_strIsNull	= " IS NULL";
		/// <summary>
		/// The N format takes its group separator and decimal digits from the NumberFormatInfo
		/// passed to string.Format.
		/// </summary>
		private const string	cm_strNumFormat = "{0:N}";

		/// <summary>
		/// Create new instance of OledbLookup
		/// </summary>
		/// <param name="strCustomStorage">Database connection info</param>
		public OdbcDbLookup(string strCustomStorage)
		{
			DataElement		xmlDBLookupMappingConnProp = new DataElement();
			xmlDBLookupMappingConnProp.SetXmlString(strCustomStorage);

			DataElement		oDatabaseNode						= xmlDBLookupMappingConnProp.FindChildElementByName("Database");
			// An undefined number still casts without error; the switch below rejects it.
			m_databaseType								= (DorvolinDbType)oDatabaseNode.GetLongAttribute("Type");
			m_strDataSource								= oDatabaseNode.GetStringAttribute("Connection").ToString();
			string			strWorkgroup					= oDatabaseNode.GetStringAttribute("Workgroup");

			Galtarix.ACConfiguration.ACConfigUtil	oConfigUtil		=	new Galtarix.ACConfiguration.ACConfigUtil();
			// A non-empty encoded attribute is passed through ACUtil with cm_nDecrypt and takes
			// precedence over the plain UserName attribute; the password below follows the same
			// rule.
			string strUser								= oDatabaseNode.GetStringAttribute("UserNameEnc");
			if (strUser != string.Empty)
			{
				strUser = oConfigUtil.ACUtil(cm_nDecrypt, cm_strInit, strUser);
			}
			else
			{
				strUser = oDatabaseNode.GetStringAttribute("UserName");
			}

			string strPassword							= oDatabaseNode.GetStringAttribute("PasswordEnc");
			if (strPassword != string.Empty)
			{
				strPassword = oConfigUtil.ACUtil(cm_nDecrypt, cm_strInit, strPassword);
			}
			else
			{
				strPassword = oDatabaseNode.GetStringAttribute("Password");
			}


			string	connString;
			switch (m_databaseType)
			{
				case DorvolinDbType.DorvolinDbTypeAccess:
				{ 
					dbFactory = OleDbFactory.Instance;

					// The file database is opened read-only; Workgroup and Password are appended
					// only when non-empty.
					connString = string.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Mode=Read;User ID={1}",
						m_strDataSource, strUser);

					if (!string.IsNullOrEmpty(strWorkgroup))
					{
						connString = connString + ";Jet OLEDB:System Database=" + strWorkgroup;
					}

					if (!string.IsNullOrEmpty(strPassword))
					{
						connString = connString + ";Password=" + strPassword;
					}
					break;
				}
				case DorvolinDbType.DorvolinDbTypeODBC:
				{
					dbFactory = OdbcFactory.Instance;

					// The Connection attribute is used as the DSN name; uid and pwd are added only
					// when non-empty.
					connString = "DSN=" + m_strDataSource;

					if (!string.IsNullOrEmpty(strUser))
					{
						connString = connString + ";uid=" + strUser;
					}

					if (!string.IsNullOrEmpty(strPassword))				
					{
						connString = connString + ";pwd=" + strPassword;				
					}

					break;
				}
				default:
					throw new DBLookupException(this, DBLookupException.ErrorsENUM.UndefinedConnectionType);
			}

			dbConnection = dbFactory.CreateConnection();
			dbConnection.ConnectionString = connString;
			// Must follow setting ConnectionString and precede quoting names, because GetTableName
			// and GetColumnName read m_strIdentifierQuote; this opens and closes the connection
			// once.
			m_strIdentifierQuote = GetIdentifierQuote(dbConnection);

			DataElement		oTableNode = oDatabaseNode.FindChildElementByName("Table");
			m_strTableName							= GetTableName(oTableNode);

			StringBuilder	connColumns				= new StringBuilder();
			// The column with Match="1" becomes both the first selected column and the WHERE
			// column; others get a leading comma. For columns A (match), B and C this builds
			// "SELECT "A","B","C" FROM ... WHERE "A"". If several are marked, the last one wins.
			foreach (DataElement oColumnNode in oTableNode.FindChildElementsByQuery("Columns//Column"))
			{
				string			strColumnName			= GetColumnName(oColumnNode);
				if (oColumnNode.GetStringAttribute("Match") == "1")
					m_strMatchColumn = strColumnName;
				else
				{
					connColumns.Append(",");
					connColumns.Append(strColumnName);
				}
			}

			DataElement		oRuntimeParameterNode = xmlDBLookupMappingConnProp.FindChildElementByName("RuntimeParameter");

			if ((oRuntimeParameterNode != null) && (!oRuntimeParameterNode.IsNull()))
			{
				// The element's text is itself XML, so it is loaded into the element before
				// CommandText is looked up.
				oRuntimeParameterNode.SetXmlString(oRuntimeParameterNode.ElementText);
				DataElement oCommandTextNode = oRuntimeParameterNode.FindChildElementByName("CommandText");
				m_strCommandText			 = oCommandTextNode.ElementText;
				m_strColumnDataType			 = oCommandTextNode.GetStringAttribute("ParameterDataType");
				m_bUserDefinedCommand		 = true;
			}
			else
			{
				m_strCommandText		= string.Format("SELECT {0}{1} FROM {2} WHERE {3}", 
					m_strMatchColumn, connColumns.ToString(), m_strTableName, m_strMatchColumn);   
				// Only generated queries need the schema probe; a user command supplies
				// ParameterDataType instead.
				GetColumnDataType();
			}		
		}

		/// <summary>
		/// Execute the database lookup
		/// </summary>
		/// <param name="strIndexValue">indexValue to lookup in database</param>
		/// <param name="bInvariantValue">use the numberic and date formatting from the invariant culture</param>
		/// <returns></returns>
		public string Lookup(string strIndexValue, bool bInvariantValue)
		{
			string	strResult				= string.Empty;
			string	strCommandText			= string.Empty;

			try
			{
				int i = 0;
				while (true)
				{
					try
					{
						// Leaves the loop on the first successful open; failures go to the retry
						// rules below.
						dbConnection.Open();
						break;
					}
					catch (System.Data.OleDb.OleDbException)
					{
						//10 tries one second apart
						if (DorvolinDbType.DorvolinDbTypeAccess == m_databaseType)
						{
							// For the file database, i runs 0 to 9 with a one-second sleep each,
							// so the eleventh failed open rethrows. An OleDbException for ODBC
							// rethrows at once, and other exception types are not caught here.
							if (10 > i++)
								System.Threading.Thread.Sleep(1000);
							else
								throw;
						}
						else
							throw;
					}
				}

				bool	bIsValNull;

				// bIsValNull is only set for empty numeric or date values, where oDatum is the "
				// IS NULL" text rather than a value.
				object	oDatum = FormatForDataType(strIndexValue, bInvariantValue, out bIsValNull);

				DbParameter	oParameter	= dbFactory.CreateParameter();
				oParameter.Value = oDatum;
				string strCommand = m_strCommandText;
				if (m_bUserDefinedCommand == false)
				{
					// The unnamed positional placeholder binds to the single parameter added in
					// ExecuteCommand.
					strCommand	+=	" = ?";	

					if (bIsValNull == true)
					{
						// Runs "... WHERE col IS NULL" with no parameter. If that finds nothing,
						// the parameter becomes an empty string and the equality query below runs
						// instead.
						strResult = ExecuteCommand(m_strCommandText + oDatum.ToString(), null, strIndexValue);
						if (string.IsNullOrEmpty(strResult))
						{
							oParameter.Value = string.Empty;
						}
					}
				}

				//if result hasn't been set yet from above, then set it.
				if (string.IsNullOrEmpty(strResult))
				{
					// A user-defined command runs here unchanged, with the parameter bound to its
					// placeholder.
					strResult = ExecuteCommand(strCommand, oParameter, strIndexValue);
				}

			}
			finally
			{
				// Runs even when opening failed or a query threw.
				dbConnection.Close();
			}

			return strResult;
		}

		/// <summary>
		/// Take the results from the datareader and contruct an xml node from it.
		/// </summary>
		/// <param name="oReader"></param>
		/// <param name="strIndexValue"></param>
		/// <returns></returns>		
		private string ConvertDataReaderToXml(DbDataReader oReader, string strIndexValue)
		{
			// No rows yields an empty string, which CachedLookup and DBLookupMgr do not cache.
			if (!oReader.HasRows)
				return string.Empty;

			// A copy of en-us with no group separator, a period decimal and the current culture's
			// digit count; 1234.5 with 2 digits becomes "1234.50".
			CultureInfo			oCultInfo = new CultureInfo("en-us");
			oCultInfo.NumberFormat.NumberGroupSeparator	= string.Empty;
			oCultInfo.NumberFormat.NumberDecimalDigits	= CultureInfo.CurrentCulture.NumberFormat.NumberDecimalDigits;
			oCultInfo.NumberFormat.NumberDecimalSeparator = ".";

			DataElement	oResultNode			= new Galtarix.RENLETEC.Xml.DataElement("Result");
			DataElement	oResultNodeList		= oResultNode.CreateChildElement("Rows");
			oResultNode.SetStringAttribute("IndexValue", strIndexValue);
			oResultNode.SetDateAttribute("ReadFromDb", DateTime.Now.ToUniversalTime());

			while(oReader.Read())
			{
				DataElement	oResultColumnsNode	= oResultNodeList.CreateChildElement("Row");
				DataElement	oSubResultNodeList	= oResultColumnsNode.CreateChildElement("Columns");

				for (int i = 0; i < oReader.FieldCount; i++)
				{
					DataElement oRowNode		= oSubResultNodeList.CreateChildElement("Column");
					oRowNode.SetStringAttribute("Name",			oReader.GetName(i));
					oRowNode.SetStringAttribute("DBDataType",	oReader.GetFieldType(i).ToString());


					// DBNull columns keep their Name and DBDataType attributes but get no text.
					if (!oReader.IsDBNull(i))
					{
						switch (oReader.GetFieldType(i).ToString())
						{
							case "System.Single":
							case "System.Double":
								{
									// Single values are widened to double and formatted through
									// the same path.
									double	dbl = Convert.ToDouble(oReader.GetValue(i), CultureInfo.InvariantCulture);
									oRowNode.ElementText = string.Format(oCultInfo.NumberFormat, cm_strNumFormat, dbl);
									break;
								}
							case "System.Decimal":
								{
									decimal	dec = oReader.GetDecimal(i);
									oRowNode.ElementText = string.Format(oCultInfo.NumberFormat, cm_strNumFormat, dec);
									break;
								}
							case "System.DateTime":
								{
									// Uses DataElement's date format, the same one CachedLookup
									// applies to remote date keys.
									oRowNode.ElementText = oReader.GetDateTime(i).ToString(DataElement.GetDateFormat());
									break;
								}
							default:
								{
									oRowNode.ElementText = oReader.GetValue(i).ToString();
									break;
								}
						}
					}
				}
			}

			return oResultNode.GetXmlString();
		}

		/// <summary>
		/// Get the parameter format for the indexvalue depending on the datatype
		/// of the column.
		/// </summary>
		/// <param name="strIndexValue">the value that was passed in from the calling application</param>
		/// <param name="bIsValNull">Is the indexvalue passed in an empty string</param>
		/// <returns>the parameter format of the indexvalue depending on the datatype</returns>
		private object FormatForDataType(string strIndexValue, bool bInvariantValue, out bool bIsValNull)
		{		
			bIsValNull = false;
			object	oDatum = null;

			switch (m_strColumnDataType)
			{
				//Formatting for oDatum based on datatype of column
				case "System.Single":
				case "System.Double":
				case "System.Decimal":
				case "System.Int32":
				{
					// An empty value marks an IS NULL lookup instead of attempting a parse.
					if (strIndexValue == string.Empty)
					{
						oDatum = cm_strIsNull;
						bIsValNull = true;
					}
					else
					{
						// The invariant culture is used when the caller's storage string had the ^
						// prefix, so "1.5" parses as one and a half regardless of local
						// separators.
						CultureInfo oInfo = bInvariantValue? CultureInfo.InvariantCulture : CultureInfo.CurrentCulture;

						try
						{
							if (m_strColumnDataType == "System.Int32")
								oDatum = int.Parse(strIndexValue, oInfo);
							else if (m_strColumnDataType == "System.Single" ||
								m_strColumnDataType == "System.Double")
								oDatum = double.Parse(strIndexValue, oInfo);
							else
								oDatum = decimal.Parse(strIndexValue, oInfo);
						}
						catch (FormatException)
						{
							// An unparseable value falls back to the raw string. Only
							// FormatException is caught here, so an OverflowException propagates.
							oDatum = strIndexValue;
						}
					}
					break;
				}

				case "System.DateTime":
				{
					if (strIndexValue == string.Empty)
					{
						oDatum = cm_strIsNull;
						bIsValNull = true;
					}
					else
					{
						CultureInfo oInfo = bInvariantValue? CultureInfo.InvariantCulture : CultureInfo.CurrentCulture;

						try
						{
							oDatum = DateTime.Parse(strIndexValue, oInfo);
						}
						catch (FormatException)
						{
							oDatum = strIndexValue;
						}
					}
					break;
				}

				default:
					// Strings and any unlisted types are passed unchanged, including empty values.
					oDatum = strIndexValue;
					break;
			}

			return oDatum;
		}

		/// <summary>
		/// Obtain the datatype of the match column.
		/// </summary>
		private void GetColumnDataType()
		{
			try
			{
				dbConnection.Open();

				// Rows are never read; the query only gives a reader whose schema table lists
				// column types.
				string strNullLookup		=	string.Format("SELECT * FROM {0} WHERE {1} IS NULL",
					m_strTableName, m_strMatchColumn);

				DbCommand	oCommand		=	CreateCommand(strNullLookup);
				using (DbDataReader	oReader	=	oCommand.ExecuteReader())
				{
					DataTable		oDataTable = oReader.GetSchemaTable();

					//retrieving the column type;
					for(int i = 0; i < oDataTable.Rows.Count; i++)
					{
						string strColumnName = oDataTable.Rows[i].ItemArray[oDataTable.Columns["ColumnName"].Ordinal].ToString();
						// Schema names come back unquoted, while m_strMatchColumn is stored
						// quoted, so the name is quoted before comparing.
						if (PutQuotesAroundIdentifier(strColumnName) == m_strMatchColumn)
						{
							m_strColumnDataType =	oDataTable.Rows[i].ItemArray[oDataTable.Columns["DataType"].Ordinal].ToString();
							break;
						}
					}
				}
			}
			finally
			{
				dbConnection.Close();
			}
		}

		/// <summary>
		/// Get the fully qualified table name
		/// </summary>
		/// <param name="tableElement"></param>
		/// <returns></returns>
		string GetTableName(DataElement tableElement)
		{
			string	tableName			= tableElement.GetStringAttribute("Name");
			tableName					= PutQuotesAroundIdentifier(tableName);

			string	tableOwner			= tableElement.GetStringAttribute("Owner");
			if (0 < tableOwner.Length)
			{
				tableOwner				= PutQuotesAroundIdentifier(tableOwner);
				// With Owner set the result is "owner"."name"; otherwise it is just the quoted
				// name.
				tableName				=  string.Format("{0}.{1}", tableOwner, tableName);
			}
			return tableName;
		}

		/// <summary>
		/// Get the fully qualified column name
		/// </summary>
		/// <param name="oColumnElement"></param>
		/// <returns></returns>
		string GetColumnName(DataElement oColumnElement)
		{
			string	strColumnName			= oColumnElement.GetStringAttribute("Name");
			strColumnName					= PutQuotesAroundIdentifier(strColumnName);

			return strColumnName;
		}

		/// <summary>
		/// Create a new database command
		/// </summary>
		/// <param name="commandText"></param>
		/// <returns></returns>
		DbCommand CreateCommand(string commandText)
		{
			DbCommand	dbCommand	= dbFactory.CreateCommand();
			dbCommand.Connection	= dbConnection;
			dbCommand.CommandText	= commandText;
			return dbCommand;
		}

		/// <summary>
		/// Get the proper quote for the database identifiers
		/// </summary>
		/// <param name="dbConnection"></param>
		/// <returns></returns>
		string GetIdentifierQuote(DbConnection dbConnection)
		{
			string	identifierQuote			=	string.Empty;
			try
			{
				dbConnection.Open();
				DataTable omTB = dbConnection.GetSchema(DbMetaDataCollectionNames.DataSourceInformation);
				// The first character of the unescaped quoted-identifier pattern is used as both
				// the opening and the closing quote.
				string strQIPattern	= Regex.Unescape((string)omTB.Rows[0][DbMetaDataColumnNames.QuotedIdentifierPattern]);
				if (strQIPattern != null && strQIPattern.Length > 0)
				{
					identifierQuote	=	strQIPattern.Substring(0, 1);
				}
			}
			finally
			{
				dbConnection.Close();
			}

			// A missing or empty pattern falls back to a double quote.
			if (0 == identifierQuote.Length)
			{
				// No quote string, all identifier quotes are double...
				identifierQuote	= "\"";
			}
			return identifierQuote;
		}

		/// <summary>
		/// Put quotes around the given identifier
		/// </summary>
		/// <param name="strIdentifier"></param>
		/// <returns></returns>
		private string PutQuotesAroundIdentifier(string strIdentifier)
		{
			// The same character wraps both sides, so quote " and name Cust give "Cust".
			string strQuoted = string.Format("{0}{1}{0}", m_strIdentifierQuote, strIdentifier);
			return strQuoted;
		}

		/// <summary>
		/// Execute the given command
		/// </summary>
		/// <param name="strCommand"></param>
		/// <param name="oParameter"></param>
		/// <returns></returns>
		private string ExecuteCommand(string strCommand, DbParameter oParameter, string strIndexValue)
		{
			using (DbCommand oDbCommand = CreateCommand(strCommand))
			{
				// A null parameter is passed by the IS NULL query, whose text has no placeholder.
				if (oParameter != null)
					oDbCommand.Parameters.Add(oParameter);

				using (DbDataReader oReader = oDbCommand.ExecuteReader())
				{
					// The XML is built while the reader is still open, before the reader and
					// command are disposed.
					return ConvertDataReaderToXml(oReader, strIndexValue);
				}
			}						
		}

	}
}
