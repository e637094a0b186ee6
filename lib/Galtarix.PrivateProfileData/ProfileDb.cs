using System;
using System.Collections.Generic;
using Galtarix.IKdoLib;

namespace Galtarix.PrivateProfileData
{
    /// <summary>
    /// The admin database through the database layer: SQL or a named procedure, with parameters
    /// given as pairs of name and value. The profile tables come with the layer's schema files
    /// (Sql\Admin\Schema\100_Profiles.sql).
    /// </summary>
    internal class ProfileDb : IDisposable
    {
        private KdoDatabase m_oDb = new KdoDatabaseClass();

        public ProfileDb()
        {
            m_oDb.Open();
        }

        private KdoCommand Command(string strSql, object[] oArgs)
        {
            KdoCommand oCommand = m_oDb.GetNewCommand(strSql, CommandType.KDO_COMMAND_DEFAULT);
            for (int i = 0; i + 1 < oArgs.Length; i += 2)
                oCommand.AddParameter(((string)oArgs[i]).TrimStart('@'), oArgs[i + 1]);
            return oCommand;
        }

        /// <summary>Runs the SQL or procedure; returns the number of rows it changed.</summary>
        public int Exec(string strSql, params object[] oArgs)
        {
            return Command(strSql, oArgs).Execute(false);
        }

        /// <summary>Runs the INSERT and returns the new row's key.</summary>
        public int Insert(string strSql, params object[] oArgs)
        {
            Exec(strSql, oArgs);
            return Convert.ToInt32(Value("SELECT last_insert_rowid()"));
        }

        /// <summary>Each row, as fnRead makes it from the recordset on that row.</summary>
        public List<T> Rows<T>(string strSql, Func<KdoRecordset, T> fnRead, params object[] oArgs)
        {
            List<T> oRows = new List<T>();
            KdoRecordset oRs = Command(strSql, oArgs).OpenRecordset();
            for (; !oRs.EOF; oRs.MoveNext())
                oRows.Add(fnRead(oRs));
            oRs.Close();
            return oRows;
        }

        /// <summary>The first field of the first row; null when there is no row.</summary>
        public object Value(string strSql, params object[] oArgs)
        {
            List<object> oValues = Rows(strSql, rs => rs.get_FieldValue(0), oArgs);
            return oValues.Count == 0 ? null : oValues[0];
        }

        public void BeginTrans() { m_oDb.BeginTransaction(); }
        public void CommitTrans() { m_oDb.CommitTransaction(); }
        public void RollBackTrans() { m_oDb.RollbackTransaction(); }

        public void Dispose()
        {
            if (m_oDb != null)
                m_oDb.Close();
            m_oDb = null;
        }
    }
}
