using System;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

namespace Galtarix.DBCopy
{
    /// <summary>A command of the data layer that a Using block releases.</summary>
    public class KcCommand : IDisposable
    {
        private readonly KdoCommand m_oCommand;

        public KcCommand(KdoCommand oCommand)
        {
            m_oCommand = oCommand;
        }

        /// <summary>Adds an input parameter; the data layer takes the value's own type.</summary>
        public void AddParameter(string strName, object oValue, DorvolinParamDataType eType, DorvolinParamDirection eDirection)
        {
            m_oCommand.AddParameter(strName, oValue);
        }

        public int Execute(bool bWantReturn)
        {
            return m_oCommand.Execute(bWantReturn);
        }

        public KdoRecordset OpenRecordset()
        {
            return m_oCommand.OpenRecordset();
        }

        public void Dispose()
        {
            if (Marshal.IsComObject(m_oCommand))
                Marshal.ReleaseComObject(m_oCommand);
        }
    }

    /// <summary>A recordset of the data layer that a Using block closes and releases.</summary>
    public class KcRecordset : IDisposable
    {
        private readonly KdoRecordset m_oRecordset;

        public KcRecordset(KdoRecordset oRecordset)
        {
            m_oRecordset = oRecordset;
        }

        public bool EOF
        {
            get { return m_oRecordset.EOF; }
        }

        public string FieldValueString(object oIndex)
        {
            return m_oRecordset.get_FieldValueString(oIndex);
        }

        public void MoveNext()
        {
            m_oRecordset.MoveNext();
        }

        public void Dispose()
        {
            m_oRecordset.Close();
            if (Marshal.IsComObject(m_oRecordset))
                Marshal.ReleaseComObject(m_oRecordset);
        }
    }
}
