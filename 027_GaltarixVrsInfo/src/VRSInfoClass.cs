/*
 * Declares the creatable COM coclass: constructing it with new makes the runtime create the COM
 * object from the class Guid. The runtime supplies each extern method body and forwards the call
 * to the underlying object. It combines many members named as in IVRSInfoOT with the toggle-patch
 * getters of IVRSInfoTP and an extra SetStopMode2QCLater, but assigns DispIds 1 to 30 in its own
 * order.
 */
namespace Galtarix.VrsInfo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ClassInterface((short) 0) is ClassInterfaceType.None, so no class interface is generated and
    /// clients see only the implemented interfaces. FCanCreate marks the coclass as creatable.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("A6721FDA-92EE-40FF-BC2C-32760574B2F5"), ClassInterface((short) 0), ComImport]
    public class VRSInfoClass : IVRSInfoEx, VRSInfo
    {
        /// <summary>
        /// Ids 1 through 0x15 (21) match IVRSInfoOT member for member, from the scanner model
        /// getter through StopOnFirstPage. The differences begin after that.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        public virtual extern void GetVRSScannerModel([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerModel);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        public virtual extern void GetVRSVersion([MarshalAs(UnmanagedType.BStr)] ref string pbstrVersionNumber);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        public virtual extern void GetVRSLocation([MarshalAs(UnmanagedType.BStr)] ref string pbstrLocation);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        public virtual extern void GetVRSScannerDriverName([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        public virtual extern void GetVRSScannerDriverDescription([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverDescription);
        /// <summary>
        /// Flags are passed as 32-bit integers, while SetSourceProperties below takes a bool that
        /// marshals as a VARIANT_BOOL.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        public virtual extern void EnableInteractiveVRS(int bEnable);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        public virtual extern void EnableHardwareErrors(int bEnable);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        public virtual extern void GetProductCode([MarshalAs(UnmanagedType.BStr)] ref string pbstrProductCode);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        public virtual extern void GetDefaultProfile([MarshalAs(UnmanagedType.BStr)] ref string pbstrDefaultProfileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        public virtual extern void SetDefaultProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        public virtual extern void CreateSource([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceType);
        /// <summary>
        /// The object argument becomes a VARIANT whose type follows the boxed value's runtime type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        public virtual extern void SetSourceProperty([MarshalAs(UnmanagedType.BStr)] string bstrSourceName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceProperty, [MarshalAs(UnmanagedType.Struct)] object vValue);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        public virtual extern void GetProfileFolder([MarshalAs(UnmanagedType.BStr)] ref string pbstrProfileFolder);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        public virtual extern void SetSourceProperties([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName, bool bEnableWidthAlignment, int alignmentOption, int jpegCompression);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(15)]
        public virtual extern void SetDefaultSource([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10)]
        public virtual extern void DeleteSource([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)]
        public virtual extern void GetVRSCertifiedScannercount(ref int pScannerCount);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x12)]
        public virtual extern void GetVRSCertifiedScannerName(int index, [MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x13)]
        public virtual extern void SetDefaultScanner([MarshalAs(UnmanagedType.BStr)] string bstrScannerName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(20)]
        public virtual extern void GetDefaultScanner([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x15)]
        public virtual extern void StopOnFirstPage(int bEnable);
        /// <summary>
        /// From this point the ids diverge from IVRSInfoOT. GetFullProfilePath is 0x16 (22) here
        /// but 0x1c (28) there, and SaveVRSProfile is 0x19 (25) here but 30 there. A late-bound
        /// call must therefore use the id of whichever dispatch interface it reaches.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)]
        public virtual extern void GetFullProfilePath([MarshalAs(UnmanagedType.BStr)] ref string pbstrProfilePath);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x17)]
        public virtual extern void SetFullProfilePath([MarshalAs(UnmanagedType.BStr)] string bstrProfilePath);
        /// <summary>
        /// It takes no arguments and returns nothing, so its only observable failure is an
        /// exception from a failing HRESULT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x18)]
        public virtual extern void SetStopMode2QCLater();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x19)]
        public virtual extern void SaveVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1a)]
        public virtual extern void LoadVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
        /// <summary>
        /// The toggle-patch getters are ordered differently from IVRSInfoTP. Here the start-mode
        /// getter is 0x1d (29) and the DPI getter is 30, whereas IVRSInfoTP gives DPI 3 and start
        /// mode 4. Each value comes back through an in/out int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1b)]
        public virtual extern void GetTogglePatchEnable(ref int pbEnable);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1c)]
        public virtual extern void GetTogglePatchSide(ref int pbBothSides);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1d)]
        public virtual extern void GetTogglePatchStartMode(ref int pbStartBitonal);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(30)]
        public virtual extern void GetTogglePatchBitonalDPI(ref int pnBitonalDPI);
    }
}
