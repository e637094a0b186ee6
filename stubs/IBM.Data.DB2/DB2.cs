// Stands in for IBM's DB2 data provider for .NET Framework (assembly IBM.Data.DB2), which no
// package registry serves for net48. Only its connection and parameter, which the suite's DB2
// provider plug-in (018) makes: no DB2 client or server is here, so a connection does not open.
using System;
using System.Data;
using System.Data.Common;

namespace IBM.Data.DB2
{
    public sealed class DB2Connection : DbConnection
    {
        public override string ConnectionString { get; set; } = "";
        public override string Database { get { return ""; } }
        public override string DataSource { get { return ""; } }
        public override string ServerVersion { get { return ""; } }
        public override ConnectionState State { get { return ConnectionState.Closed; } }
        public override void ChangeDatabase(string databaseName) { throw NoServer(); }
        public override void Close() { }
        public override void Open() { throw NoServer(); }
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { throw NoServer(); }
        protected override DbCommand CreateDbCommand() { throw NoServer(); }

        private static Exception NoServer()
        {
            return new InvalidOperationException("No DB2 client or server is here.");
        }
    }

    public sealed class DB2Parameter : DbParameter
    {
        public override DbType DbType { get; set; } = DbType.String;
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; } = "";
        public override int Size { get; set; }
        public override string SourceColumn { get; set; } = "";
        public override bool SourceColumnNullMapping { get; set; }
        public override object Value { get; set; }
        public override void ResetDbType() { DbType = DbType.String; }
    }
}
