/*
 * Wraps a save-file dialog so the user picks both a file name and a Crystal Reports export format.
 * The constructor registers each format in a list keyed by its zero-based position, then builds
 * the dialog filter from that list in the same order. Filter entry N, counted from 1 as the dialog
 * does, therefore maps to list key N-1. The Type property converts in both directions through that
 * shared position, while FileName and ShowForm pass straight through to the dialog and Dispose
 * releases it.
 */
using System.Collections.Specialized;
using System.Text;
using System.Windows.Forms;
using CrystalDecisions.Shared;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Export dialog for saving a report in a selected format.
	/// </summary>
	public class ExportDialog : System.IDisposable
	{
		#region Private Members

		SaveFileDialog m_oExportFileDialog = new SaveFileDialog();
		/// <summary>
		/// Keys are the ints 0, 1, 2… assigned by AddType, and ListDictionary enumerates in
		/// insertion order, which keeps filter order and key order aligned.
		/// </summary>
		System.Collections.Specialized.ListDictionary m_oTypeList = new ListDictionary();

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes the ExportDialog class and its members
		/// </summary>
		public ExportDialog()
		{
			m_oExportFileDialog.Title = ReportViewerRes.LoadString("ExportDialogTitle");

			AddType("rpt", CrystalDecisions.Shared.ExportFormatType.CrystalReport);
			AddType("pdf", CrystalDecisions.Shared.ExportFormatType.PortableDocFormat);
			AddType("xls", CrystalDecisions.Shared.ExportFormatType.Excel);
			// Two formats may share an extension (xls, rtf); they stay separate filter entries
			// with their own description and index.
			AddType("xls", CrystalDecisions.Shared.ExportFormatType.ExcelRecord);
			AddType("doc", CrystalDecisions.Shared.ExportFormatType.WordForWindows);
			AddType("rtf", CrystalDecisions.Shared.ExportFormatType.EditableRTF);
			AddType("rtf", CrystalDecisions.Shared.ExportFormatType.RichText);

			StringBuilder strFilter = new StringBuilder();
			foreach (System.Collections.DictionaryEntry oItem in m_oTypeList)
			{
				ExportType oExportType = oItem.Value as ExportType;
				// Each entry has the form "<description> (*.pdf)|*.pdf|", the display text and
				// pattern pair the dialog filter expects.
				strFilter.AppendFormat("{0} (*.{1})|*.{1}|", oExportType.Description, oExportType.Extension);
			}
			// Drops the trailing '|' left by the last AppendFormat; seven entries are always
			// added, so the builder is never empty here.
			m_oExportFileDialog.Filter = strFilter.ToString(0, strFilter.Length - 1);
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// IDisposable.Dispose implementation
		/// </summary>
		public void Dispose()
		{
			if (m_oExportFileDialog != null)
			{
				m_oExportFileDialog.Dispose();
				// Nulling the field makes a repeated Dispose call do nothing.
				m_oExportFileDialog = null;
			}
		}

		/// <summary>
		/// Displays the file dialog
		/// </summary>
		/// <param name="frmOwner">Owner of the dialog.</param>
		/// <returns>Dialog results.</returns>
		public DialogResult ShowForm(Form frmOwner)
		{
			return m_oExportFileDialog.ShowDialog(frmOwner);
		}

		/// <summary>
		/// Gets/Sets the filename
		/// </summary>
		public string FileName
		{
			get { return m_oExportFileDialog.FileName; }
			set { m_oExportFileDialog.FileName = value; }
		}

		/// <summary>
		/// Gets/Sets the export type
		/// </summary>
		public CrystalDecisions.Shared.ExportFormatType Type
		{
			get
			{
				// FilterIndex is 1-based: choosing the third entry gives 3, which reads key 2, the
				// Excel entry.
				int nIndex = m_oExportFileDialog.FilterIndex - 1;
				ExportType oExportType = m_oTypeList[nIndex] as ExportType;
				return oExportType.Type;
			}
			set
			{
				// The first entry with a matching format wins; a format not in the list leaves
				// FilterIndex unchanged.
				for (int nIndex = 0; nIndex < m_oTypeList.Count; nIndex++)
				{
					ExportType oExportType = m_oTypeList[nIndex] as ExportType;
					if (oExportType.Type == value)
					{
						m_oExportFileDialog.FilterIndex = nIndex + 1;
						break;
					}
				}
			}
		}
		#endregion

		#region Private Methods

		private void AddType(string strExtension, CrystalDecisions.Shared.ExportFormatType eType)
		{
			// Using the current count as the key gives consecutive keys from 0, and the
			// description is read from the resource named after the enum, e.g.
			// "ExportFormatType.Excel".
			int nIndex = m_oTypeList.Count;
			string strDescKey = "ExportFormatType." + eType.ToString();

			m_oTypeList.Add(nIndex, new ExportType(ReportViewerRes.LoadString(strDescKey), strExtension, eType));
		}

		#endregion

		#region Private Classes
		private class ExportType
		{
			private string	m_strDescription;
			private string	m_strExtension;
			private CrystalDecisions.Shared.ExportFormatType m_eType;

			public ExportType(string strDescription, string strExtension, CrystalDecisions.Shared.ExportFormatType eType)
			{
				m_strDescription = strDescription;
				m_strExtension = strExtension;
				m_eType = eType;
			}

			public string Description
			{
				get { return m_strDescription; }
			}

			public string Extension
			{
				get { return m_strExtension; }
			}

			public CrystalDecisions.Shared.ExportFormatType Type
			{
				get { return m_eType; }
			}
		}
		#endregion
	}
}
