// Stands in for ADO (the interop assembly ADODB over Windows' COM data access, msado15), which
// 042 uses only to list a data source's table and view aliases (OpenSchema). ADO is not here:
// a connection opens and closes, and its schema recordsets are empty, so no alias is listed;
// the tables and views themselves come from ADO.NET.
using System.Collections;
using System.Collections.Generic;

namespace ADODB
{
    public enum SchemaEnum
    {
        adSchemaTables = 20,
        adSchemaViews = 23,
    }

    public class Field
    {
        public string Name { get; set; }
        public object Value { get; set; }
    }

    public class Fields : IEnumerable
    {
        private readonly List<Field> m_oFields = new List<Field>();

        public Field this[object oIndex]
        {
            get { return oIndex is string ? m_oFields.Find(f => f.Name == (string)oIndex) : m_oFields[(int)oIndex]; }
        }

        public IEnumerator GetEnumerator()
        {
            return m_oFields.GetEnumerator();
        }
    }

    /// <summary>A recordset with no rows.</summary>
    public class Recordset
    {
        private readonly Fields m_oFields = new Fields();

        public bool EOF { get { return true; } }
        public Fields Fields { get { return m_oFields; } }
        public void MoveFirst() { }
        public void MoveNext() { }
    }

    public class ConnectionClass
    {
        public string ConnectionString { get; set; }
        public void Open() { }
        public void Close() { }

        public Recordset OpenSchema(SchemaEnum eSchema)
        {
            return new Recordset();
        }
    }
}
