using System;
using System.Collections.Generic;
using System.Data;
using System.IO;

namespace Galtarix.PrivateProfileData
{
    /// <summary>The profile tables of the admin database: SQL with named parameters, one open connection.</summary>
    internal class ProfileDb : IDisposable
    {
        private IDbConnection m_oConnection;
        private readonly Stack<IDbTransaction> m_oTransactions = new Stack<IDbTransaction>();

        public ProfileDb()
        {
            m_oConnection = Open();
            using (StreamReader oReader = new StreamReader(typeof(ProfileDb).Assembly.GetManifestResourceStream("ProfileSchema.sql")))
                Exec(oReader.ReadToEnd());
        }

        private static IDbConnection Open()
        {
            string strFile = Path.Combine(Galtarix.RENLETEC.Configuration.AscentInfo.ServerPath, "AdminDB", "ACSystem.db");
            Directory.CreateDirectory(Path.GetDirectoryName(strFile));
            IDbConnection o = new Mono.Data.Sqlite.SqliteConnection("Data Source=" + strFile);
            o.Open();
            return o;
        }

        private IDbCommand Command(string strSql, object[] oArgs)
        {
            IDbCommand oCommand = m_oConnection.CreateCommand();
            oCommand.CommandText = strSql;
            if (m_oTransactions.Count > 0)
                oCommand.Transaction = m_oTransactions.Peek();
            for (int i = 0; i + 1 < oArgs.Length; i += 2)
            {
                IDbDataParameter p = oCommand.CreateParameter();
                p.ParameterName = (string)oArgs[i];
                p.Value = oArgs[i + 1] ?? DBNull.Value;
                oCommand.Parameters.Add(p);
            }
            return oCommand;
        }

        /// <summary>Runs the SQL; oArgs are pairs of parameter name and value.</summary>
        public int Exec(string strSql, params object[] oArgs)
        {
            using (IDbCommand c = Command(strSql, oArgs))
                return c.ExecuteNonQuery();
        }

        /// <summary>Runs the INSERT and returns the new row's key.</summary>
        public int Insert(string strSql, params object[] oArgs)
        {
            using (IDbCommand c = Command(strSql + "; SELECT last_insert_rowid()", oArgs))
                return Convert.ToInt32(c.ExecuteScalar());
        }

        public List<object[]> Rows(string strSql, params object[] oArgs)
        {
            List<object[]> oRows = new List<object[]>();
            using (IDbCommand c = Command(strSql, oArgs))
            using (IDataReader r = c.ExecuteReader())
                while (r.Read())
                {
                    object[] oRow = new object[r.FieldCount];
                    r.GetValues(oRow);
                    for (int i = 0; i < oRow.Length; i++)
                        if (oRow[i] is DBNull) oRow[i] = null;
                    oRows.Add(oRow);
                }
            return oRows;
        }

        /// <summary>The first row, or null.</summary>
        public object[] Row(string strSql, params object[] oArgs)
        {
            List<object[]> oRows = Rows(strSql, oArgs);
            return oRows.Count == 0 ? null : oRows[0];
        }

        public void Proc(string strName, params object[] oArgs)
        {
            throw new NotImplementedException(strName);
        }

        public int BeginTrans()
        {
            m_oTransactions.Push(m_oConnection.BeginTransaction());
            return m_oTransactions.Count;
        }

        public void CommitTrans() { m_oTransactions.Pop().Commit(); }
        public void RollBackTrans() { m_oTransactions.Pop().Rollback(); }

        public void Dispose()
        {
            if (m_oConnection != null)
                m_oConnection.Dispose();
            m_oConnection = null;
        }
    }
}
