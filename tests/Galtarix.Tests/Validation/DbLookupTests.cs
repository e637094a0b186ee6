/*
 * Tests of the database lookup manager against a throwaway SQLite database reached through ODBC.
 * The base class writes a one-entry odbc.ini for a random data source name, points ODBCINI at it
 * and fills a Customer table. Storage builds the settings XML that names the data source, table,
 * match column and returned columns, and Manager gives an initialized manager. The tests call
 * Lookup with settings and a value, then check the returned XML, caching, checksums and remote
 * lookups.
 */
using System;
using System.Data.Odbc;
using System.IO;
using System.Net;
using Galtarix.DBLookup;
using Galtarix.Tests.AcisRemote;
using Galtarix.Tests.Data;
using Xunit;

namespace Galtarix.Tests.Validation
{
    /// <summary>
    /// A lookup database of its own for each test: SQLite through unixODBC's SQLite3 driver, under
    /// a data source name that ODBCINI points at.
    /// </summary>
    public abstract class OdbcTest : DataTest
    {
        /// <summary>
        /// Eight hex characters of a new GUID give each test its own data source name, for example
        /// Lookup1a2b3c4d.
        /// </summary>
        protected readonly string Dsn = "Lookup" + Guid.NewGuid().ToString("N").Substring(0, 8);

        protected OdbcTest()
        {
            string strIni = Path.Combine(Server, "odbc.ini");
            File.WriteAllText(strIni, "[" + Dsn + "]\nDriver=SQLite3\nDatabase=" + Path.Combine(Server, "lookup.db") + "\n");
            // ODBCINI is set for the whole process, so the next connection finds this test's data
            // source.
            Environment.SetEnvironmentVariable("ODBCINI", strIni);
            // Two customers share number 7, so lookups matching several rows can be checked.
            Odbc("CREATE TABLE Customer (Number INTEGER, Name TEXT, City TEXT)",
                 "INSERT INTO Customer VALUES (42, 'Smith', 'Leeds')",
                 "INSERT INTO Customer VALUES (7, 'Jones', 'York')",
                 "INSERT INTO Customer VALUES (7, 'Brown', 'Hull')");
        }

        protected void Odbc(params string[] astrSql)
        {
            // Each call opens and closes its own connection, so its statements are done before the
            // manager looks up again.
            using (OdbcConnection oConnection = new OdbcConnection("DSN=" + Dsn))
            {
                oConnection.Open();
                foreach (string strSql in astrSql)
                    new OdbcCommand(strSql, oConnection).ExecuteNonQuery();
            }
        }

        /// <summary>The settings that the plug-in (042) stores: Customer.Number matched, Name and City returned.</summary>
        protected string Storage(string strValidationAttributes = "", string strDatabaseAttributes = "")
        {
            // Both attribute strings are pasted into the tags as given; the empty defaults leave
            // only extra spaces.
            return "<Validation " + strValidationAttributes + "><Database Type=\"2\" Connection=\"" + Dsn + "\" " + strDatabaseAttributes + ">" +
                   "<Table Name=\"Customer\" Owner=\"\"><Columns><Column Name=\"Number\" Match=\"1\" /><Column Name=\"Name\" IndexField=\"Name\" />" +
                   "<Column Name=\"City\" IndexField=\"City\" /></Columns></Table></Database></Validation>";
        }

        protected static DBLookupMgr Manager()
        {
            DBLookupMgr oManager = new DBLookupMgr();
            // Lookup refuses a manager on which Init has not run, as the refusal test shows.
            oManager.Init(false);
            return oManager;
        }
    }

    public class DbLookupTests : OdbcTest
    {
        private static string Names(string strResult)
        {
            RENLETEC.Xml.DataElement oResult = new RENLETEC.Xml.DataElement();
            oResult.SetXmlString(strResult);
            // Gives the Name column of each returned row, in row order, joined by commas.
            return string.Join(",", oResult.FindAllChildElementsByName("Rows/Row/Columns/Column[@Name='Name']").ConvertAll(c => c.ElementText));
        }

        [Fact]
        public void ALookupReturnsTheMatchingRowsOfTheDataSource()
        {
            DBLookupMgr oManager = Manager();
            string strResult = oManager.Lookup(Storage(), "42");
            Assert.Contains("<Column Name=\"Number\" DBDataType=\"System.Int32\">42</Column><Column Name=\"Name\" DBDataType=\"System.String\">Smith</Column>" +
                            "<Column Name=\"City\" DBDataType=\"System.String\">Leeds</Column>", strResult);
            Assert.Equal("Jones,Brown", Names(oManager.Lookup(Storage(), "7")));
            // No matching row gives an empty string, not an empty result document.
            Assert.Equal("", oManager.Lookup(Storage(), "9"));
        }

        [Fact]
        public void CachedResultsAreServedUntilTheCacheIsCleared()
        {
            string strStorage = Storage("WorkstationCacheEnabled=\"1\" WorkstationCacheResults=\"10\" WorkstationCacheUserDefinedTimeout=\"0\"");
            DBLookupMgr oManager = Manager();
            Assert.Equal("Smith", Names(oManager.Lookup(strStorage, "42")));
            Odbc("UPDATE Customer SET Name = 'Smythe' WHERE Number = 42");
            // With the workstation cache on, the repeated lookup returns the cached row despite
            // the update, while the same lookup without cache settings sees the new name.
            Assert.Equal("Smith", Names(oManager.Lookup(strStorage, "42")));
            Assert.Equal("Smythe", Names(oManager.Lookup(Storage(), "42")));

            // The ClearConnectionCache command in place of settings empties the cache and returns
            // an empty string.
            Assert.Equal("", oManager.Lookup("ClearConnectionCache", ""));
            Assert.Equal("Smythe", Names(oManager.Lookup(strStorage, "42")));
        }

        [Fact]
        public void AlteredSettingsAndAnUninitializedManagerAreRefused()
        {
            DBLookupException e = Assert.Throws<DBLookupException>(() => Manager().Lookup(Storage("DbChecksum=\"1\""), "42"));
            Assert.Equal((int)DBLookupException.ErrorsENUM.ChecksumError, e.Error);
            e = Assert.Throws<DBLookupException>(() => new DBLookupMgr().Lookup(Storage(), "42"));
            Assert.Equal("The database lookup manager is not initialized: call Init before Lookup.", e.Message);

            DBLookupMgr oManager = Manager();
            string strStorage = Storage("DbChecksum=\"0\"");
            // The checksum is computed over the settings with a placeholder value, then written
            // into that attribute, and the lookup then passes the check.
            strStorage = strStorage.Replace("DbChecksum=\"0\"", "DbChecksum=\"" + oManager.GenerateChecksum(strStorage, "DbChecksum") + "\"");
            Assert.Equal("Smith", Names(oManager.Lookup(strStorage, "42")));
        }

        [Fact]
        public void ARemoteLookupGoesToThePrimaryCentralSite()
        {
            string strStorage = Storage("", "ConnectRemotely=\"1\"");
            using (CentralSite oSite = new CentralSite())
            {
                // The central site row is marked primary, so a remote lookup goes to this site's
                // URL.
                OpenSystem("INSERT INTO AcisCentralSite (SiteGUID, SiteName, SiteURL, IsPrimary) VALUES ('{1}', 'Central', '" + oSite.Url + "', 1)").Close();
                Assert.Equal("Smith", Names(Manager().Lookup(strStorage, "42")));
            }
            // Once the site is disposed its URL no longer answers, and the remote lookup throws
            // WebException.
            Assert.Throws<WebException>(() => Manager().Lookup(strStorage, "42"));
        }
    }
}
