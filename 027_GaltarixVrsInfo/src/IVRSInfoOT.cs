/*
 * Declares a dual COM interface, identified by its Guid, through which managed code queries and
 * configures a scanner-information server. It covers version, location, driver and product
 * strings; sources, scanners and profiles; and behaviour flags. Casting a runtime-callable wrapper
 * to this interface performs QueryInterface for that Guid. Early-bound calls then use vtable slots
 * in declaration order, while late-bound callers use the DispId values. Results come back through
 * ref parameters, and because no method uses PreserveSig, a failing HRESULT surfaces as an
 * exception.
 */
namespace Galtarix.VrsInfo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// FDual exposes both a vtable and IDispatch, and FOleAutomation limits members to automation
    /// types such as BSTR, VARIANT and 32-bit integers. Reordering, inserting or removing a member
    /// shifts every later vtable slot and breaks calls into the existing server.
    /// </summary>
    [Guid("1FA58658-AF06-4B15-BF7D-D884D10C78F5"), ComImport, TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDual)]
    public interface IVRSInfoOT
    {
        /// <summary>
        /// Each ref string is marshaled as an in/out BSTR. The current managed value is sent in,
        /// and on return the marshaler replaces it with a new string built from the BSTR the server
        /// wrote.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void GetVRSScannerModel([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerModel);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void GetVRSVersion([MarshalAs(UnmanagedType.BStr)] ref string pbstrVersionNumber);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void GetVRSLocation([MarshalAs(UnmanagedType.BStr)] ref string pbstrLocation);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void GetVRSScannerDriverName([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void GetVRSScannerDriverDescription([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverDescription);
        /// <summary>
        /// The flag is a plain 32-bit integer, not a bool, so it crosses as a C-style int. By
        /// contrast, the bool in SetSourceProperties marshals as a VARIANT_BOOL by default on COM
        /// interfaces.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void EnableInteractiveVRS(int bEnable);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void EnableHardwareErrors(int bEnable);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        void GetProductCode([MarshalAs(UnmanagedType.BStr)] ref string pbstrProductCode);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void GetDefaultProfile([MarshalAs(UnmanagedType.BStr)] ref string pbstrDefaultProfileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        void SetDefaultProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void CreateSource([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceType);
        /// <summary>
        /// The value is marshaled as a VARIANT, so its runtime type decides the variant type the
        /// server receives. For example, a boxed int arrives as VT_I4 and a string as VT_BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        void SetSourceProperty([MarshalAs(UnmanagedType.BStr)] string bstrSourceName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceProperty, [MarshalAs(UnmanagedType.Struct)] object vValue);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        void GetProfileFolder([MarshalAs(UnmanagedType.BStr)] ref string pbstrProfileFolder);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        void SetSourceProperties([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName, bool bEnableWidthAlignment, int alignmentOption, int jpegCompression);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(15)]
        void SetDefaultSource([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName);
        /// <summary>
        /// The DispIds run consecutively from 1 to 31 in mixed notation: 0x10 is 16, 0x13 is 19,
        /// the decimal 20 follows, and 0x15 is 21, continuing up to 30 and 0x1f, which is 31.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10)]
        void DeleteSource([MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [MarshalAs(UnmanagedType.BStr)] string bstrSourceName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)]
        void GetVRSCertifiedScannercount(ref int pScannerCount);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x12)]
        void GetVRSCertifiedScannerName(int index, [MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x13)]
        void SetDefaultScanner([MarshalAs(UnmanagedType.BStr)] string bstrScannerName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(20)]
        void GetDefaultScanner([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x15)]
        void StopOnFirstPage(int bEnable);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)]
        void LaunchVRSAdmin(int bSynchronous);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x17)]
        void GetProfileCount(ref int pProfileCount);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x18)]
        void GetProfileName(int index, [MarshalAs(UnmanagedType.BStr)] ref string pbstrProfileName);
        /// <summary>
        /// The setting is selected by a tagVRSSCANNERSETTING value, and the result returns as an
        /// in/out VARIANT, so the boxed object's type has to be checked before converting it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x19)]
        void GetScannerSettings([MarshalAs(UnmanagedType.BStr)] string scannerName, tagVRSSCANNERSETTING settingID, [MarshalAs(UnmanagedType.Struct)] ref object pValue);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1a)]
        void GetLicenseLevel(ref int pLicenseLevel);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1b)]
        void GetProfileSetting([MarshalAs(UnmanagedType.BStr)] string bstrProfileName, [MarshalAs(UnmanagedType.BStr)] string bstrSetting, ref int pValue);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1c)]
        void GetFullProfilePath([MarshalAs(UnmanagedType.BStr)] ref string pbstrProfilePath);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1d)]
        void SetFullProfilePath([MarshalAs(UnmanagedType.BStr)] string bstrProfilePath);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(30)]
        void SaveVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1f)]
        void LoadVRSProfile([MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
    }
}
