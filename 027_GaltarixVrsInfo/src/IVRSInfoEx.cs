/*
 * Declares a dual COM interface that covers many of the scanner and profile operations of
 * IVRSInfo. It adds source management, default-profile and profile-folder access, full profile
 * paths and a product-code query. It has no QC-mode, UI, admin-launch, icon, running-state or
 * license-level members. Being dual, each member is reachable by its DispId through IDispatch or
 * by its vtable slot, so both the DispId values and the declaration order must stay as they are.
 * Flags are int here, unlike the sbyte flags of IVRSInfo.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
namespace Galtarix.VrsInfo
{
	[Guid("1642D7CA-A919-4B7D-8DBD-666FA1894C1D")]
	[ComImport]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IVRSInfoEx
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSScannerModel([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerModel);
		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSVersion([MarshalAs(UnmanagedType.BStr)] ref string pbstrVersionNumber);
		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSLocation([MarshalAs(UnmanagedType.BStr)] ref string pbstrLocation);
		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSScannerDriverName([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverName);
		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSScannerDriverDescription([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverDescription);
		[DispId(6)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void EnableInteractiveVRS(int bEnable);
		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void EnableHardwareErrors(int bEnable);
		[DispId(8)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetProductCode([MarshalAs(UnmanagedType.BStr)] ref string pbstrProductCode);
		[DispId(9)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetDefaultProfile([MarshalAs(UnmanagedType.BStr)] ref string pbstrDefaultProfileName);
		[DispId(10)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetDefaultProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
		/// <summary>
		/// Sources are addressed within a scanner: CreateSource, SetDefaultSource and DeleteSource
		/// all take the scanner name first and the source name second, and creation also takes a
		/// type string.
		/// </summary>
		[DispId(11)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void CreateSource([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceType);
		/// <summary>
		/// Unlike the other source calls, this one takes no scanner name; vValue is marshaled as a
		/// VARIANT, so its runtime type decides which VARIANT type the object receives.
		/// </summary>
		[DispId(12)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetSourceProperty([MarshalAs(UnmanagedType.BStr)] string bstrSourceName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceProperty, [MarshalAs(UnmanagedType.Struct)] object vValue);
		[DispId(13)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetProfileFolder([MarshalAs(UnmanagedType.BStr)] ref string pbstrProfileFolder);
		/// <summary>
		/// bEnableWidthAlignment is a bool, which COM interop marshals by default as a
		/// VARIANT_BOOL, while alignmentOption and jpegCompression are plain ints passed through
		/// unchecked.
		/// </summary>
		[DispId(14)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetSourceProperties([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName, bool bEnableWidthAlignment, int alignmentOption, int jpegCompression);
		[DispId(15)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetDefaultSource([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName);
		[DispId(16)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void DeleteSource([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName);
		[DispId(17)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSCertifiedScannercount(ref int pScannerCount);
		[DispId(18)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetVRSCertifiedScannerName(int index, [MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);
		[DispId(19)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetDefaultScanner([MarshalAs(UnmanagedType.BStr)] string bstrScannerName);
		/// <summary>
		/// Here MethodImpl comes before DispId; attribute order has no effect on the dispatch ID or
		/// the vtable slot.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(20)]
		void GetDefaultScanner([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);
		[DispId(21)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void StopOnFirstPage(int bEnable);
		/// <summary>
		/// GetFullProfilePath and SetFullProfilePath read and write a whole path as a BSTR, in
		/// contrast to SaveVRSProfile and LoadVRSProfile, which take only a profile name.
		/// </summary>
		[DispId(22)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetFullProfilePath([MarshalAs(UnmanagedType.BStr)] ref string pbstrProfilePath);
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(23)]
		void SetFullProfilePath([MarshalAs(UnmanagedType.BStr)] string bstrProfilePath);
		[DispId(24)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SetStopMode2QCLater();
		[DispId(25)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void SaveVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(26)]
		void LoadVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(27)]
		void GetTogglePatchEnable(ref int pbEnable);
		[DispId(28)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetTogglePatchSide(ref int pbBothSides);
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(29)]
		void GetTogglePatchStartMode(ref int pbStartBitonal);
		[DispId(30)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void GetTogglePatchBitonalDPI(ref int pnBitonalDPI);
	}
}
