// Stands in for ADO (the interop assembly ADODB over Windows' COM data access, msado15), which
// 042 uses only to list a data source's table and view aliases (OpenSchema). The connection
// string goes to the ODBC driver manager (unixODBC here), as ADO's ODBC provider hands it on; a
// schema recordset holds the data source's SQLTables rows under ADO's column names: every type
// (tables, views, aliases, synonyms, system tables) for adSchemaTables, the views for
// adSchemaViews. A failing ODBC call throws a COMException with the driver's message, as ADO does.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;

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
        internal readonly List<Field> m_oFields = new List<Field>();

        public Field this[object oIndex]
        {
            // A name not in the row gives null in this stub, unlike ADO, which raises an error
            // ("Item cannot be found in the collection").
            get { return oIndex is string ? m_oFields.Find(f => f.Name == (string)oIndex) : m_oFields[(int)oIndex]; }
        }

        public IEnumerator GetEnumerator()
        {
            return m_oFields.GetEnumerator();
        }
    }

    /// <summary>A recordset of the rows read when it was opened.</summary>
    public class Recordset
    {
        internal readonly List<Fields> m_oRows = new List<Fields>();
        private int m_nRow;

        public bool EOF { get { return m_nRow >= m_oRows.Count; } }
        public Fields Fields { get { return m_oRows[m_nRow]; } }
        public void MoveFirst() { m_nRow = 0; }
        public void MoveNext() { m_nRow++; }
    }

    public class ConnectionClass
    {
        private const short SQL_HANDLE_ENV = 1, SQL_HANDLE_DBC = 2, SQL_HANDLE_STMT = 3, SQL_NTS = -3, SQL_C_CHAR = 1;
        /// <summary>
        /// Every schema recordset here has just these five columns, from SQLTables, even for
        /// adSchemaViews. ADO's adSchemaTables rowset has more, such as TABLE_GUID and
        /// DATE_CREATED, and its adSchemaViews rowset has other columns, such as VIEW_DEFINITION.
        /// </summary>
        private static readonly string[] s_astrColumns = { "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE", "DESCRIPTION" };
        private IntPtr m_hEnv, m_hDbc;

        public string ConnectionString { get; set; }

        public void Open()
        {
            Check(SQL_HANDLE_ENV, IntPtr.Zero, SQLAllocHandle(SQL_HANDLE_ENV, IntPtr.Zero, out m_hEnv));
            Check(SQL_HANDLE_ENV, m_hEnv, SQLSetEnvAttr(m_hEnv, 200, (IntPtr)3, 0)); // ODBC 3
            Check(SQL_HANDLE_ENV, m_hEnv, SQLAllocHandle(SQL_HANDLE_DBC, m_hEnv, out m_hDbc));
            short nLen;
            if (!Ok(SQLDriverConnect(m_hDbc, IntPtr.Zero, ConnectionString ?? "", SQL_NTS, IntPtr.Zero, 0, out nLen, 0)))
            {
                COMException oError = Error(SQL_HANDLE_DBC, m_hDbc);
                Free();
                throw oError;
            }
        }

        public void Close()
        {
            SQLDisconnect(m_hDbc);
            Free();
        }

        public Recordset OpenSchema(SchemaEnum eSchema)
        {
            IntPtr hStmt;
            Check(SQL_HANDLE_DBC, m_hDbc, SQLAllocHandle(SQL_HANDLE_STMT, m_hDbc, out hStmt));
            try
            {
                Check(SQL_HANDLE_STMT, hStmt, SQLTables(hStmt, null, SQL_NTS, null, SQL_NTS, null, SQL_NTS, eSchema == SchemaEnum.adSchemaViews ? "VIEW" : null, SQL_NTS));
                Recordset oRecordset = new Recordset();
                byte[] abBuffer = new byte[1024];
                short nRet;
                while (Ok(nRet = SQLFetch(hStmt)))
                {
                    Fields oRow = new Fields();
                    for (ushort i = 1; i <= s_astrColumns.Length; i++)
                    {
                        IntPtr nInd;
                        Check(SQL_HANDLE_STMT, hStmt, SQLGetData(hStmt, i, SQL_C_CHAR, abBuffer, (IntPtr)abBuffer.Length, out nInd));
                        // A value longer than the 1024-byte buffer comes back cut to 1023 bytes
                        // here, because truncation (SQL_SUCCESS_WITH_INFO) passes as success; ADO
                        // returns the whole value.
                        oRow.m_oFields.Add(new Field { Name = s_astrColumns[i - 1], Value = (long)nInd < 0 ? (object)DBNull.Value : Encoding.UTF8.GetString(abBuffer, 0, Array.IndexOf(abBuffer, (byte)0)) });
                    }
                    oRecordset.m_oRows.Add(oRow);
                }
                if (nRet != 100) // SQL_NO_DATA
                    Check(SQL_HANDLE_STMT, hStmt, nRet);
                return oRecordset;
            }
            finally
            {
                SQLFreeHandle(SQL_HANDLE_STMT, hStmt);
            }
        }

        private void Free()
        {
            SQLFreeHandle(SQL_HANDLE_DBC, m_hDbc);
            SQLFreeHandle(SQL_HANDLE_ENV, m_hEnv);
            m_hDbc = m_hEnv = IntPtr.Zero;
        }

        private static bool Ok(short nRet) { return nRet == 0 || nRet == 1; }

        private static void Check(short nType, IntPtr hHandle, short nRet)
        {
            if (!Ok(nRet))
                throw Error(nType, hHandle);
        }

        /// <summary>The driver's first diagnostic as ADO reports a provider error.</summary>
        private static COMException Error(short nType, IntPtr hHandle)
        {
            StringBuilder oState = new StringBuilder(6), oMessage = new StringBuilder(1024);
            int nNative;
            short nLen;
            if (hHandle == IntPtr.Zero || !Ok(SQLGetDiagRec(nType, hHandle, 1, oState, out nNative, oMessage, (short)oMessage.Capacity, out nLen)))
                oMessage.Append("The ODBC driver manager failed.");
            return new COMException(oMessage.ToString(), unchecked((int)0x80004005));
        }

        [DllImport("odbc32.dll")] private static extern short SQLAllocHandle(short nType, IntPtr hInput, out IntPtr hOutput);
        [DllImport("odbc32.dll")] private static extern short SQLSetEnvAttr(IntPtr hEnv, int nAttribute, IntPtr nValue, int nLength);
        [DllImport("odbc32.dll")] private static extern short SQLDriverConnect(IntPtr hDbc, IntPtr hWnd, string strIn, short nIn, IntPtr pOut, short nOutMax, out short nOut, ushort nCompletion);
        [DllImport("odbc32.dll")] private static extern short SQLTables(IntPtr hStmt, string strCatalog, short n1, string strSchema, short n2, string strTable, short n3, string strType, short n4);
        [DllImport("odbc32.dll")] private static extern short SQLFetch(IntPtr hStmt);
        [DllImport("odbc32.dll")] private static extern short SQLGetData(IntPtr hStmt, ushort nColumn, short nCType, byte[] abValue, IntPtr nMax, out IntPtr nInd);
        [DllImport("odbc32.dll")] private static extern short SQLGetDiagRec(short nType, IntPtr hHandle, short nRecord, StringBuilder oState, out int nNative, StringBuilder oMessage, short nMax, out short nLen);
        [DllImport("odbc32.dll")] private static extern short SQLDisconnect(IntPtr hDbc);
        [DllImport("odbc32.dll")] private static extern short SQLFreeHandle(short nType, IntPtr hHandle);
    }
}
