/*
 * The notifier's COM interface, declared dual so that it can be called through its vtable or
 * through IDispatch by DispId. It holds the same fifteen members as CaptureNotifierClass, with the
 * same DispIds and marshalling. Strings cross as BStr, and records come back as interface
 * pointers.
 */
namespace Galtarix.Notifier.Interop
{
	using System;
	using System.Runtime.InteropServices;
	/// <summary>
	/// For a ComImport interface the order of the member declarations sets the vtable slots.
	/// Reordering, adding or removing members here would make calls land on the wrong native
	/// method.
	/// </summary>
	[ComImport, Guid("9E17C457-3469-423B-A569-0EA302968741"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface ICaptureNotifier
	{
		[DispId(2)]
		int EnumerateWorkflows([Out, MarshalAs(UnmanagedType.BStr)] out string workflows);
		
		[DispId(3)]
		int EnumerateFontSets([Out, MarshalAs(UnmanagedType.BStr)] out string fontSets);
		
		[DispId(4)]
		int EnumerateActiveStations([Out, MarshalAs(UnmanagedType.BStr)] out string stationList);
		
		[DispId(5)]
		int EnumerateDictionaries([Out, MarshalAs(UnmanagedType.BStr)] out string dictionaryList);
		
		[DispId(6)]
		int EnumerateZoneFiles([Out, MarshalAs(UnmanagedType.BStr)] out string zoneFiles);
		
		[DispId(7)]
		int GetWorkflowStatus([MarshalAs(UnmanagedType.BStr), In] string Workflow, [Out] out int wfStatus);
		
		[DispId(8)]
		int DoesDocExist([MarshalAs(UnmanagedType.BStr), In] string Workflow, [MarshalAs(UnmanagedType.BStr), In] string DocName);
		
		[DispId(9)]
		int DeleteDocument([MarshalAs(UnmanagedType.BStr), In] string Workflow, [MarshalAs(UnmanagedType.BStr), In] string DocName);
		
		[DispId(12)]
		int GetActiveLogEntry([In] int RecordNum, [MarshalAs(UnmanagedType.Interface), Out] out CaptureDocRecord record);
		
		[DispId(13)]
		int GetFinishedLogEntry([In] int RecordNum, [MarshalAs(UnmanagedType.Interface), Out] out CaptureDocRecord record);
		
		[DispId(14)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetErrorStrings([MarshalAs(UnmanagedType.BStr), In] string ErrorList);
		
		[DispId(16)]
		int GetStationLogEntry([MarshalAs(UnmanagedType.BStr), In] string station, [In] int RecordNum, [MarshalAs(UnmanagedType.Interface), Out] out CaptureStationRecord record);
		
		[DispId(17)]
		int NotifierInitialize([MarshalAs(UnmanagedType.BStr), In] string hubDir);
		
		[DispId(18)]
		int NotifierUninitialize();
	}
}
