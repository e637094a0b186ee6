/*
 * Declares the managed face of a COM coclass: constructing ATLCoVrsInfoClass asks the runtime to
 * create the COM object registered under the class Guid. Every method is an extern InternalCall
 * stub that the runtime forwards to that object rather than running managed code.
 * ClassInterfaceType.None means no class interface is generated, so calls reach the object through
 * the interfaces listed in the class declaration, and these signatures must match those interfaces
 * exactly. No method uses PreserveSig, so a failing HRESULT from the object surfaces as an
 * exception.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
namespace Galtarix.VrsInfo
{
	[TypeLibType(TypeLibTypeFlags.FCanCreate)]
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("BE1A7073-FF17-4D08-B447-DB68459D48CB")]
	[ComImport]
	public class ATLCoVrsInfoClass : IVRSInfo, ATLCoVrsInfo
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetVRSScannerModel([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerModel);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetVRSVersion([MarshalAs(UnmanagedType.BStr)] ref string pbstrVersionNumber);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetVRSLocation([MarshalAs(UnmanagedType.BStr)] ref string pbstrLocation);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetVRSScannerDriverName([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetVRSScannerDriverDescription([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverDescription);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void EnableInteractiveVRS(sbyte bEnable);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void EnableHardwareErrors(sbyte bEnable);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetVRSCertifiedScannercount(ref int pScannerCount);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetVRSCertifiedScannerName(int index, [MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void SetDefaultScanner([MarshalAs(UnmanagedType.BStr)] string bstrScannerName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetDefaultScanner([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void StopOnFirstPage(sbyte bEnable);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void SetStopMode2QCLater();
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void SaveVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void LoadVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void LaunchVRSAdmin(sbyte bSynchronous);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetVRSQCMode(ref int pVRSQCMode);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void SetVRSQCMode(tagVRSQCMODES VRSQCMode);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void ShowVRSUI();
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void IsVRSRunning();
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void EnableVRSIconOptions(sbyte bEnable);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetTogglePatchEnable(ref int pbEnable);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetTogglePatchSide(ref int pbBothSides);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetTogglePatchStartMode(ref int pbStartBitonal);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetTogglePatchBitonalDPI(ref int pnBitonalDPI);
		[MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void GetLicenseLevel(ref int pLicenseLevel);
	}
}
