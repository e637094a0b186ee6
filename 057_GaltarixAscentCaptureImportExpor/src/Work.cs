/*
 * Implements the COM interface as a thin adapter over an inner import/export worker, created once
 * per instance and kept for its lifetime. Most members forward straight to that worker. Transfer,
 * Unpack, Title and the show/hide/clear members go through a main dialog built around the same
 * worker, so settings made through the forwarding members are seen by the dialog. The dialog is
 * created lazily on first use and released by Dispose.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using Galtarix.VBA.Interop;
using Galtarix.IKdoLib;


namespace Galtarix.AscentCapture.ImportExportCom
{
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("1B64B0CD-2045-4172-A312-052279BFD41D")]
	[ComVisible(true)]
	public class Work: IWork
	{
		/// <summary>
		/// Created with the adapter and never replaced, so every property set before a Transfer or
		/// Unpack reaches the same worker the dialog uses.
		/// </summary>
		Galtarix.AscentCapture.ImportExport.Work		work	= new Galtarix.AscentCapture.ImportExport.Work();
		Galtarix.AscentCapture.ImportExport.frmMain    mainDialog;

		public String ServerPath
		{
			get {return work.ServerPath;}
			set {work.ServerPath = value;}
		}

		public bool DoCancel
		{
			set
			{
				work.DoCancel = value;
			}
		}

		public void PopFromSrc()
		{
			work.PopFromSrc();
		}

		public bool CopySamplePages
		{
			get { return work.CopySamplePages; }
			set { work.CopySamplePages = value; }
		}

		public String DestinationDirectory
		{
			get { return work.DestinationDirectory; }
			set { work.DestinationDirectory = value; }
		}

		public String SourceDirectory
		{
			get { return work.SourceDirectory; }
			set { work.SourceDirectory = value; }
		}

		public String SourceFile
		{
			get { return work.SourceFile; }
			set { work.SourceFile = value; }
		}

		public String DestFile
		{
			get { return work.DestFile; }
			set { work.DestFile = value; }
		}

		public TransferMode TransferMode
		{
			// Both casts reuse the numeric value, e.g. UpdateIfExist (2) becomes the inner mode
			// with value 2, so the two enum declarations must stay in step.
			get { return (TransferMode)work.TransferMode; }
			set { work.TransferMode = (Galtarix.AscentCapture.ImportExport.Work.TransferModes)value; }
		}

		public TransferDirection TransferType
		{
			set { work.TransferType = (Galtarix.AscentCapture.ImportExport.Work.TransferDirection)value; }
		}

		public void Transfer (String packFile)
		{
			// An empty string from a COM caller is turned into null before it reaches the dialog;
			// any other value, null included, passes through unchanged.
			MainDialog.Transfer("" == packFile ? null : packFile);
		}

		public void XmlExportBatchClass(int batchId, int pubBatchClassId)
        {
			work.XmlExportBatchClass(batchId, pubBatchClassId);
		}

		public void Unpack (String fileName)
		{
			MainDialog.Unpack(fileName);
		}

		public void Pack (String fileName)
		{
			work.Pack(fileName);
		}

		public void Remove(string batchClassName)
		{
			work.Remove(batchClassName);
		}

		public void RemoveAll()
		{
			work.RemoveAll();
		}

		public void Add(String batchClassName)
		{
			work.Add(batchClassName);
		}

		public int Count
		{
			get { return work.Count; }
		}

		public String this[int index]
		{
			// The inner worker exposes its elements through an Item method rather than an indexer.
			get { return work.Item(index); }
		}

		public void CreateDestinationDirectory()
		{
			work.CreateDestinationDirectory();
		}

		public void ClearDestinationDirectory()
		{
			work.ClearDestinationDirectory();
		}

		public void ClearSourceDirectory()
		{
			work.ClearSourceDirectory();
		}

		public void SetDatabase(IKdoDatabase database)
		{
			work.SetDatabase(database);
		}

		public void LogTheError (String errMsg, int errValue, int lineNo, String moduleName)
		{
			work.LogTheError(errMsg, errValue, lineNo, moduleName);
		}

		public void DestRepairCompactDatabase()
		{
			work.DestRepairCompactDatabase();
		}

		public String DestSetupDataDirectory
		{
			get {return work.DestSetupDataDirectory;}
		}

		public String SrcSetupDataDirectory
		{
			get {return work.SrcSetupDataDirectory;}
		}

		public Collection OldNameCollection
		{
			get { return work.OldNameCollection; }
		}

		public int GetNewBatchDefIDFromOldName(String oldBatchName)
		{
			return work.GetNewBatchDefIDFromOldName(oldBatchName);
		}

		public String Title
		{
			// Reading or writing the title creates the hidden dialog if it does not exist yet.
			get { return MainDialog.lblCaption.Text;  }
			set {MainDialog.lblCaption.Text = value;  }
		}

		
		public void ShowDialog ()
		{
			MainDialog.Show();
		}

		public void HideDialog()
		{
			MainDialog.Hide();
		}

		public void ClearScreen()
		{
			MainDialog.ClearScreen();
		}

		public bool ImportExportBatchClassData
		{
			set { work.ImportExportBatchClassData = value; }
		}

		public void Dispose()
		{
			// Only the dialog is released here; after this, any dialog member builds a fresh
			// hidden one.
			if (null != mainDialog)
			{
				mainDialog.Dispose();
				mainDialog = null;
			}
		}

		private Galtarix.AscentCapture.ImportExport.frmMain MainDialog
		{
			get
			{
				if (null == mainDialog)
				{
					mainDialog = new Galtarix.AscentCapture.ImportExport.frmMain(work);
					// Hidden right after construction so that merely touching the dialog, for
					// instance to set Title, does not display it; ShowDialog is the call that
					// makes it visible.
					mainDialog.Visible = false;
				}
				return mainDialog;
			}
		}
	}
}
