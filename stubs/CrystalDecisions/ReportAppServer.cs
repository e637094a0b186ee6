// Stand-in for the report engine's report application server types (CrystalDecisions.
// ReportAppServer): the client document's database controller and the connection information
// that the report viewer (046) hands it. The stand-in engine reads the connection's database
// name (QE_DatabaseName) as the database file to open.
using System.Collections.Generic;

namespace CrystalDecisions.ReportAppServer.DataDefModel
{
    public class PropertyBag
    {
        private readonly Dictionary<string, object> m_oValues = new Dictionary<string, object>();

        public void Add(string strName, object oValue) { m_oValues[strName] = oValue; }

        public object this[string strName]
        {
            get { object o; return m_oValues.TryGetValue(strName, out o) ? o : null; }
        }
    }

    public class PropertyBagClass : PropertyBag { }

    public class ConnectionInfo
    {
        public PropertyBag Attributes { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
    }

    public class ConnectionInfoClass : ConnectionInfo { }

    public class ConnectionInfos : List<ConnectionInfo> { }

    public class ConnectionInfosClass : ConnectionInfos { }

    /// <summary>A table of the report; the stand-in's reports name none (their query is plain SQL).</summary>
    public interface ISCRTable
    {
        ISCRTable Clone(bool bDeep);
        string QualifiedName { get; set; }
        string Alias { get; set; }
        ConnectionInfo ConnectionInfo { get; set; }
    }

    public class Database
    {
        public readonly List<ISCRTable> Tables = new List<ISCRTable>();
    }
}

namespace CrystalDecisions.ReportAppServer.Controllers
{
    using CrystalDecisions.ReportAppServer.DataDefModel;

    public class DatabaseController
    {
        internal ConnectionInfos ConnectionInfos;

        public void SetConnectionInfos(ConnectionInfos oInfos) { ConnectionInfos = oInfos; }

        public void SetTableLocation(ISCRTable oTable, ISCRTable oNewTable) { }
    }
}

namespace CrystalDecisions.ReportAppServer.ClientDoc
{
    using CrystalDecisions.ReportAppServer.Controllers;
    using CrystalDecisions.ReportAppServer.DataDefModel;

    public interface ISCDReportClientDocument
    {
        DatabaseController DatabaseController { get; }
        Database Database { get; }
    }

    internal class ReportClientDocument : ISCDReportClientDocument
    {
        private readonly DatabaseController m_oController = new DatabaseController();
        private readonly Database m_oDatabase = new Database();

        public DatabaseController DatabaseController { get { return m_oController; } }
        public Database Database { get { return m_oDatabase; } }
    }
}
