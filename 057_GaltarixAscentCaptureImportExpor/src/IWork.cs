/*
 * Declares the COM-facing contract for batch-class import and export. Two public enums let callers
 * pick the direction and the conflict handling of a transfer. The interface lets a COM client set
 * paths and options, manage a list of batch-class names, and drive transfers, packing and a
 * progress dialog. It is exposed as IUnknown-only, so clients bind through its vtable and member
 * order fixes each slot.
 */
using System;
using System.Runtime.InteropServices;

using Galtarix.VBA.Interop;
using Galtarix.IKdoLib;


namespace Galtarix.AscentCapture.ImportExportCom
{

	#region Inner types

	[ComVisible(true), Guid("FEFC12CC-65C0-479B-A5C4-C2002E2E2238")]
	public enum TransferDirection
	{
		/// <summary>
		/// The explicit values matter: the implementing class casts these enums numerically onto
		/// its inner counterparts.
		/// </summary>
		ImportFromDB = 0,
		ImportFromXML = 1,
		ExportToXml = 2,
	};


	[ComVisible(true), Guid("B001FA07-0491-4877-9A4C-80ED31721DBC")]
	public enum TransferMode
	{
		CreateNewIfNotExist = 0, 
		DuplicateIfExist,
		UpdateIfExist,
	};

	
	[ComVisible(true), Guid("F5E9DFF8-003C-4D90-A47F-3A2393FCAEB7")]
	enum ModeType
	{
		Added = 0,
		Modified,
		LeftAlone,
	};

	#endregion

	[ComVisibleAttribute(true), 
		InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown),
		Guid("7CEA408A-C06C-4A63-8543-03751C961905")]
	public interface IWork
	{
		String ServerPath					{ get; set; }
		bool   DoCancel						{ set; }
		void PopFromSrc();
		bool   CopySamplePages				{ get; set; }
		String DestinationDirectory			{ get; set; }
		String SourceDirectory				{ get; set; }
		String SourceFile					{ get; set; }
		String DestFile						{ get; set; }
		TransferMode TransferMode			{ get; set; }
		/// <summary>
		/// Write-only, as are DoCancel and ImportExportBatchClassData; the direction cannot be read
		/// back through this interface.
		/// </summary>
		TransferDirection TransferType		{ set;     }

		void Transfer(String packFile);
		void XmlExportBatchClass(int batchId, int pubBatchClassId);

		void Unpack([In, Out] String fileName);
		void Pack(String fileName);

		void Remove(String batchClassName);
		void RemoveAll();  

		void Add(String batchClassName);

		int Count							{ get;     }

		String this[int index] { get; }

		void CreateDestinationDirectory();
		void ClearDestinationDirectory();
		void ClearSourceDirectory();


		void SetDatabase(IKdoDatabase database);

		void LogTheError (String errMsg, int errValue, int lineNo, String moduleName);

		void DestRepairCompactDatabase();

		String DestSetupDataDirectory		{ get; }
		String SrcSetupDataDirectory		{ get; }

		Collection OldNameCollection		{ get; }

		int GetNewBatchDefIDFromOldName(String oldBatchName);

		String Title						{ get; set;}

		void ShowDialog ();
		void HideDialog();
		void ClearScreen();

		bool ImportExportBatchClassData		{ set;     }

		void Dispose();
	}
}
