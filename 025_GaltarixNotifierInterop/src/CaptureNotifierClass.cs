/*
 * A COM class that managed code creates with new, whose methods have no managed body and pass
 * straight to the COM object. The object can list workflows, font sets, active stations,
 * dictionaries and zone files as strings, and can check or delete a document within a workflow. It
 * can read active, finished and station log records by number, turn an error list into text, and
 * start or stop against a hub directory. Its events come from _ICaptureNotifierEvents.
 */
namespace Galtarix.Notifier.Interop
{
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using Galtarix.Notifier.Interop;
	
	/// <summary>
	/// ComImport with this Guid makes new CaptureNotifierClass() create the COM object registered
	/// under that class id. ClassInterfaceType.None means no extra class interface is produced. The
	/// ComSourceInterfaces string names the event interface and ends with a double null, as that
	/// attribute requires.
	/// </summary>
	[ComImport, Guid("09E09531-2F38-421F-9ACA-A0C2CBAD9F13"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate), ComSourceInterfaces("Galtarix.Notifier.Interop._ICaptureNotifierEvents\0\0")]
	public class CaptureNotifierClass : ICaptureNotifier, CaptureNotifier, _ICaptureNotifierEvents_Event
	{
		/// <summary>
		/// InternalCall on an extern method means the runtime sends each call to the COM object.
		/// Each DispId here is kept equal to the one on the matching ICaptureNotifier member.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
		public virtual extern int EnumerateWorkflows([Out, MarshalAs(UnmanagedType.BStr)] out string workflows);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
		public virtual extern int EnumerateFontSets([Out, MarshalAs(UnmanagedType.BStr)] out string fontSets);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
		public virtual extern int EnumerateActiveStations([Out, MarshalAs(UnmanagedType.BStr)] out string stationList);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
		public virtual extern int EnumerateDictionaries([Out, MarshalAs(UnmanagedType.BStr)] out string dictionaryList);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
		public virtual extern int EnumerateZoneFiles([Out, MarshalAs(UnmanagedType.BStr)] out string zoneFiles);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
		public virtual extern int GetWorkflowStatus([In, MarshalAs(UnmanagedType.BStr)] string Workflow, out int wfStatus);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
		public virtual extern int DoesDocExist([In, MarshalAs(UnmanagedType.BStr)] string Workflow, [In, MarshalAs(UnmanagedType.BStr)] string DocName);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
		public virtual extern int DeleteDocument([In, MarshalAs(UnmanagedType.BStr)] string Workflow, [In, MarshalAs(UnmanagedType.BStr)] string DocName);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
		public virtual extern int GetActiveLogEntry([In] int RecordNum, [Out, MarshalAs(UnmanagedType.Interface)] out CaptureDocRecord record);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
		public virtual extern int GetFinishedLogEntry([In] int RecordNum, [Out, MarshalAs(UnmanagedType.Interface)] out CaptureDocRecord record);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetErrorStrings([In, MarshalAs(UnmanagedType.BStr)] string ErrorList);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(16)]
		public virtual extern int GetStationLogEntry([In, MarshalAs(UnmanagedType.BStr)] string station, [In] int RecordNum, [Out, MarshalAs(UnmanagedType.Interface)] out CaptureStationRecord record);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(17)]
		public virtual extern int NotifierInitialize([In, MarshalAs(UnmanagedType.BStr)] string hubDir);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(18)]
		public virtual extern int NotifierUninitialize();
	}
}
