/*
 * Declares the IUnknown-based COM interface that ATLCoVrsInfoClass implements, with queries and
 * settings for scanners, drivers, profiles, QC mode, toggle patches and license level. Because it
 * is IUnknown-only, callers bind through the vtable, and the slot order follows the declaration
 * order here. Reordering, inserting or removing a member shifts every later slot, so calls land on
 * the wrong native method. Outputs come back through ref parameters, not return values.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
namespace Galtarix.VrsInfo
{
	[ComImport]
	[Guid("645BF6D1-5E3F-4CCA-AFE1-C2A55DC72F57")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IVRSInfo
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSScannerModel([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerModel);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSVersion([MarshalAs(UnmanagedType.BStr)] ref string pbstrVersionNumber);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSLocation([MarshalAs(UnmanagedType.BStr)] ref string pbstrLocation);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSScannerDriverName([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSScannerDriverDescription([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverDescription);
		/// <summary>
		/// Flags are sbyte here, whereas IVRSInfoEx declares the same-named methods with int, so
		/// code moving between the two interfaces must change the argument type.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		void EnableInteractiveVRS(sbyte bEnable);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void EnableHardwareErrors(sbyte bEnable);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSCertifiedScannercount(ref int pScannerCount);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSCertifiedScannerName(int index, [MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetDefaultScanner([MarshalAs(UnmanagedType.BStr)] string bstrScannerName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetDefaultScanner([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void StopOnFirstPage(sbyte bEnable);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetStopMode2QCLater();
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SaveVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void LoadVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void LaunchVRSAdmin(sbyte bSynchronous);
		/// <summary>
		/// The mode comes back as a raw int while SetVRSQCMode takes tagVRSQCMODES, so comparing
		/// the two needs a cast.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSQCMode(ref int pVRSQCMode);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetVRSQCMode(tagVRSQCMODES VRSQCMode);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void ShowVRSUI();
		/// <summary>
		/// Returns nothing: success is a normal return and failure is a thrown exception.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		void IsVRSRunning();
		[MethodImpl(MethodImplOptions.InternalCall)]
		void EnableVRSIconOptions(sbyte bEnable);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetTogglePatchEnable(ref int pbEnable);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetTogglePatchSide(ref int pbBothSides);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetTogglePatchStartMode(ref int pbStartBitonal);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetTogglePatchBitonalDPI(ref int pnBitonalDPI);
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetLicenseLevel(ref int pLicenseLevel);
	}
}
