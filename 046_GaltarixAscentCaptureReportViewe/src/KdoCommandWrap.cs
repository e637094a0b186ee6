/*
 * Forwards IKdoCommand members to the wrapped command and adds IDisposable, so callers can use a
 * using block to free the underlying COM reference at a known point. Dispose is the only member
 * with logic of its own, and after it runs the wrapped reference is null.
 */
using Galtarix.IKdoLib;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Provides a wrapper around the KDO Command object to implement IDisposable for .NET.
	/// </summary>
	public class KdoCommandWrap : IKdoCommand, System.IDisposable
	{
		private IKdoCommand		m_oCommand;

		/// <summary>
		/// Constructor for a KDO command wrapper.
		/// </summary>
		/// <param name="oCommand">The command to wrapper.</param>
		public KdoCommandWrap(IKdoCommand oCommand)
		{
			m_oCommand = oCommand;
		}

		#region IDisposable Members

		/// <summary>
		/// IDisposable.Dispose implementation
		/// </summary>
		public void Dispose()
		{
			if(m_oCommand != null)
			{
				// ReleaseComObject is called only when the command is a COM wrapper; a managed
				// implementation is simply dropped. Nulling the field afterwards makes a second
				// Dispose call do nothing.
				if (System.Runtime.InteropServices.Marshal.IsComObject (m_oCommand)) System.Runtime.InteropServices.Marshal.ReleaseComObject (m_oCommand);
				m_oCommand = null;
			}
		}

		#endregion

		#region IKdoCommand Members

		public Galtarix.IKdoLib.KdoParameter AddParameter(string bstrName, object varValue, int lLength)
		{
			// This three-argument overload fills in ParameterType.AutoType for the four-argument
			// call.
			return m_oCommand.AddParameter(bstrName, varValue, lLength, ParameterType.AutoType);
		}

		public Galtarix.IKdoLib.KdoParameter AddParameter(string bstrName, object varValue, int lLength, Galtarix.IKdoLib.ParameterType eType)
		{
			return m_oCommand.AddParameter(bstrName, varValue, lLength, eType);
		}

		public int Execute(bool bWantReturn)
		{
			return m_oCommand.Execute(bWantReturn);
		}

		public Galtarix.IKdoLib.KdoDatabase Database
		{
			get { return m_oCommand.Database; }
			set { m_oCommand.Database = value; }
		}

		public string Command
		{
			get { return m_oCommand.Command; }
			set { m_oCommand.Command = value; }
		}

		public Galtarix.IKdoLib.CommandType CommandType
		{
			get { return m_oCommand.CommandType; }
			set { m_oCommand.CommandType = value; }
		}

		public string StoredProcedure
		{
			// The property is write-only here, so the value can be set through the wrapper but not
			// read back.
			set { m_oCommand.StoredProcedure = value; }
		}

		public Galtarix.IKdoLib.KdoRecordset OpenRecordset()
		{
			return m_oCommand.OpenRecordset();
		}

		public object get_ParameterValue(int lParameter)
		{
			return m_oCommand.get_ParameterValue(lParameter);
		}

		public int ParameterCount
		{
			get { return m_oCommand.ParameterCount; }
		}

		#endregion
	}
}
