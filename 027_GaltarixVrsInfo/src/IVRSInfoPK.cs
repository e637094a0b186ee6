/*
 * Declares a separate dual COM interface, with its own Guid, for listing, loading, saving and
 * deleting profiles, reading source name and configuration strings, and setting one enable flag.
 * Its DispIds are numbered 1 to 11.
 */
namespace Galtarix.VrsInfo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("0863ED6C-32DE-4359-A64C-71894C3C0B3C"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
    public interface IVRSInfoPK
    {
        /// <summary>
        /// These DispIds are independent of IVRSInfoOT. GetProfileCount is 1 here but 0x17 (23)
        /// there, so a late-bound caller must use the id belonging to the interface it actually
        /// obtained.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void GetProfileCount(ref int pProfileCount);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void GetVRSScannerDriverName([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void GetProfileName(int index, [MarshalAs(UnmanagedType.BStr)] ref string pbstrProfileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void LoadVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void SaveVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void GetVRSLocation([MarshalAs(UnmanagedType.BStr)] ref string pbstrLocation);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void GetSourceKPMName([MarshalAs(UnmanagedType.BStr)] ref string pbstrSourceKPMName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        void GetSourceKPMConfigString([MarshalAs(UnmanagedType.BStr)] ref string pbstrSrcKPMConfigStr);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void GetActiveProfileName([MarshalAs(UnmanagedType.BStr)] ref string pbstrActiveProfileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        void DeleteVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
        /// <summary>
        /// The flag crosses as a 32-bit integer, like the enable methods on IVRSInfoOT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void EnableACD(int bEnable);
    }
}
