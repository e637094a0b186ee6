/*
 * Declares managed wrappers for three creatable COM classes, two enums and an event interface, so
 * that C# code can create the objects and call them directly. No method has a managed body: each
 * extern call is routed by the runtime to the matching COM method. Strings cross as BSTRs, flags
 * and counts as 32-bit ints, and loosely typed values as VARIANTs. Results come back through ref
 * parameters. Because no method uses PreserveSig, a failing HRESULT surfaces as a managed
 * exception instead of a return code.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galtarix.VrsInfo
{
   /// <summary>
   /// The Guid is the CLSID, so with ComImport, "new VRSInfoTPClass()" makes the runtime create the
   /// COM object with that CLSID. ClassInterfaceType.None stops a class interface from being
   /// generated, so calls bind only through the implemented interfaces.
   /// </summary>
   [Guid("6C669013-373E-4477-9FD1-CA7A722655AC")]
   [ClassInterface(ClassInterfaceType.None)]
   [TypeLibType(TypeLibTypeFlags.FCanCreate)]
   [ComImport]
   public class VRSInfoTPClass : IVRSInfoTP, VRSInfoTP
   {
      /// <summary>
      /// The ref int is an in/out slot: the caller's variable is sent in and overwritten with
      /// whatever the COM side writes before returning.
      /// </summary>
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(1)]
      public virtual extern void GetTogglePatchEnable(ref int pbEnable);
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(2)]
      public virtual extern void GetTogglePatchSide(ref int pbBothSides);
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(3)]
      public virtual extern void GetTogglePatchBitonalDPI(ref int pnBitonalDPI);
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(4)]
      public virtual extern void GetTogglePatchStartMode(ref int pbBitonalStartMode);
      /// <summary>
      /// With no out parameter and no return value, the only signal a caller gets is whether the
      /// call returns or throws the exception built from a failing HRESULT.
      /// </summary>
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(5)]
      public virtual extern void IsVRSRunning();
   }

   /// <summary>
   /// The values are explicit and start at 1, so 0 is not a named member; these numbers are what
   /// cross to the COM side.
   /// </summary>
   public enum tagVRSSCANNERSETTING
   {
      VRSSCAN_BRIGHTNESS = 1,
      VRSSCAN_CONTRAST = 2
   }

   /// <summary>
   /// The values are implicit, EVERYPAGE = 0 through DISABLED = 3, so inserting or reordering
   /// members changes the numbers the COM side receives.
   /// </summary>
   public enum tagVRSQCMODES
   {
      EVERYPAGE,
      ONERRORS,
      FIRSTPAGE,
      DISABLED
   }

   /// <summary>
   /// Same creation pattern as VRSInfoTPClass under its own CLSID; DispIds here run from 1 to 31 in
   /// declaration order.
   /// </summary>
   [Guid("F7C59A4E-C5A0-43ED-8B64-403830EDC809")]
   [ClassInterface(ClassInterfaceType.None)]
   [TypeLibType(TypeLibTypeFlags.FCanCreate)]
   [ComImport]
   public class VRSInfoOTClass : IVRSInfoOT, VRSInfoOT
   {
      /// <summary>
      /// The ref string goes in as a BSTR, and on return the caller's variable is replaced by the
      /// BSTR the COM side wrote, converted back to a managed string.
      /// </summary>
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(1)]
      public virtual extern void GetVRSScannerModel([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerModel);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(2)]
      public virtual extern void GetVRSVersion([MarshalAs(UnmanagedType.BStr)] ref string pbstrVersionNumber);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(3)]
      public virtual extern void GetVRSLocation([MarshalAs(UnmanagedType.BStr)] ref string pbstrLocation);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(4)]
      public virtual extern void GetVRSScannerDriverName([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(5)]
      public virtual extern void GetVRSScannerDriverDescription([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverDescription);

      /// <summary>
      /// The flag crosses as a plain 32-bit int, so the COM side sees the exact number passed
      /// rather than a converted boolean.
      /// </summary>
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(6)]
      public virtual extern void EnableInteractiveVRS([In] int bEnable);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(7)]
      public virtual extern void EnableHardwareErrors([In] int bEnable);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(8)]
      public virtual extern void GetProductCode([MarshalAs(UnmanagedType.BStr)] ref string pbstrProductCode);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(9)]
      public virtual extern void GetDefaultProfile([MarshalAs(UnmanagedType.BStr)] ref string pbstrDefaultProfileName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(10)]
      public virtual extern void SetDefaultProfile([In] [MarshalAs(UnmanagedType.BStr)] string bstrProfileName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(11)]
      public virtual extern void CreateSource([In] [MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [In] [MarshalAs(UnmanagedType.BStr)] string bstrSourceName, [In] [MarshalAs(UnmanagedType.BStr)] string bstrSourceType);

      /// <summary>
      /// vValue is marshaled as a VARIANT whose type follows the boxed runtime value; for example,
      /// a boxed int 5 arrives as a VT_I4 holding 5.
      /// </summary>
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(12)]
      public virtual extern void SetSourceProperty([In] [MarshalAs(UnmanagedType.BStr)] string bstrSourceName, [In] [MarshalAs(UnmanagedType.BStr)] string bstrSourceProperty, [In] [MarshalAs(UnmanagedType.Struct)] object vValue);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(13)]
      public virtual extern void GetProfileFolder([MarshalAs(UnmanagedType.BStr)] ref string pbstrProfileFolder);

      /// <summary>
      /// bEnableWidthAlignment is a bool, which COM interop marshals by default as VARIANT_BOOL
      /// (true as -1). This differs from the int flags elsewhere, which pass their value unchanged.
      /// </summary>
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(14)]
      public virtual extern void SetSourceProperties([In] [MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [In] [MarshalAs(UnmanagedType.BStr)] string bstrSourceName, [In] bool bEnableWidthAlignment, [In] int alignmentOption, [In] int jpegCompression);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(15)]
      public virtual extern void SetDefaultSource([In] [MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [In] [MarshalAs(UnmanagedType.BStr)] string bstrSourceName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(16)]
      public virtual extern void DeleteSource([In] [MarshalAs(UnmanagedType.BStr)] string bstrScannerName, [In] [MarshalAs(UnmanagedType.BStr)] string bstrSourceName);

      /// <summary>
      /// Returns the count through the ref int, and GetVRSCertifiedScannerName takes an index
      /// alongside it, so a caller can read each name by position.
      /// </summary>
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(17)]
      public virtual extern void GetVRSCertifiedScannercount(ref int pScannerCount);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(18)]
      public virtual extern void GetVRSCertifiedScannerName([In] int index, [MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(19)]
      public virtual extern void SetDefaultScanner([In] [MarshalAs(UnmanagedType.BStr)] string bstrScannerName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(20)]
      public virtual extern void GetDefaultScanner([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(21)]
      public virtual extern void StopOnFirstPage([In] int bEnable);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(22)]
      public virtual extern void LaunchVRSAdmin([In] int bSynchronous);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(23)]
      public virtual extern void GetProfileCount(ref int pProfileCount);

      /// <summary>
      /// Takes a position as a plain int and writes the profile name into the ref string;
      /// GetProfileCount supplies how many positions there are.
      /// </summary>
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(24)]
      public virtual extern void GetProfileName([In] int index, [MarshalAs(UnmanagedType.BStr)] ref string pbstrProfileName);

      /// <summary>
      /// settingID crosses as its int value, for example VRSSCAN_CONTRAST as 2. pValue receives a
      /// VARIANT that becomes a boxed managed value whose type depends on what the COM side
      /// returns.
      /// </summary>
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(25)]
      public virtual extern void GetScannerSettings([In] [MarshalAs(UnmanagedType.BStr)] string scannerName, [In] tagVRSSCANNERSETTING settingID, [MarshalAs(UnmanagedType.Struct)] ref object pValue);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(26)]
      public virtual extern void GetLicenseLevel(ref int pLicenseLevel);

      /// <summary>
      /// Unlike GetScannerSettings, the setting value comes back as a plain int, not a VARIANT.
      /// </summary>
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(27)]
      public virtual extern void GetProfileSetting([In] [MarshalAs(UnmanagedType.BStr)] string bstrProfileName, [In] [MarshalAs(UnmanagedType.BStr)] string bstrSetting, ref int pValue);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(28)]
      public virtual extern void GetFullProfilePath([MarshalAs(UnmanagedType.BStr)] ref string pbstrProfilePath);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(29)]
      public virtual extern void SetFullProfilePath([In] [MarshalAs(UnmanagedType.BStr)] string bstrProfilePath);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(30)]
      public virtual extern void SaveVRSProfile([In] [MarshalAs(UnmanagedType.BStr)] string bstrProfileName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(31)]
      public virtual extern void LoadVRSProfile([In] [MarshalAs(UnmanagedType.BStr)] string bstrProfileName);
   }

   /// <summary>
   /// DispIds restart at 1 here. Methods sharing a name with VRSInfoOTClass therefore carry
   /// different ids, for example GetProfileCount is 1 here but 23 there, and LoadVRSProfile is 4
   /// versus 31.
   /// </summary>
   [Guid("BE234AD0-E79D-451C-94DD-2F6F86399187")]
   [ClassInterface(ClassInterfaceType.None)]
   [TypeLibType(TypeLibTypeFlags.FCanCreate)]
   [ComImport]
   public class VRSInfoPKClass : IVRSInfoPK, VRSInfoPK
   {
      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(1)]
      public virtual extern void GetProfileCount(ref int pProfileCount);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(2)]
      public virtual extern void GetVRSScannerDriverName([MarshalAs(UnmanagedType.BStr)] ref string pbstrScannerDriverName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(3)]
      public virtual extern void GetProfileName([In] int index, [MarshalAs(UnmanagedType.BStr)] ref string pbstrProfileName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(4)]
      public virtual extern void LoadVRSProfile([In] [MarshalAs(UnmanagedType.BStr)] string bstrProfileName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(5)]
      public virtual extern void SaveVRSProfile([In] [MarshalAs(UnmanagedType.BStr)] string bstrProfileName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(6)]
      public virtual extern void GetVRSLocation([MarshalAs(UnmanagedType.BStr)] ref string pbstrLocation);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(7)]
      public virtual extern void GetSourceKPMName([MarshalAs(UnmanagedType.BStr)] ref string pbstrSourceKPMName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(8)]
      public virtual extern void GetSourceKPMConfigString([MarshalAs(UnmanagedType.BStr)] ref string pbstrSrcKPMConfigStr);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(9)]
      public virtual extern void GetActiveProfileName([MarshalAs(UnmanagedType.BStr)] ref string pbstrActiveProfileName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(10)]
      public virtual extern void DeleteVRSProfile([In] [MarshalAs(UnmanagedType.BStr)] string bstrProfileName);

      [MethodImpl(MethodImplOptions.InternalCall)]
      [DispId(11)]
      public virtual extern void EnableACD([In] int bEnable);
   }

   /// <summary>
   /// Being IUnknown-based rather than dispatch-based, calls bind by vtable slot in declaration
   /// order, so adding or reordering methods shifts the slots the COM side uses.
   /// </summary>
   [Guid("7B8E4B8A-75B6-4B59-9F9A-301C174F5A64")]
   [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
   [ComImport]
   public interface _IProfNotifyEvents
   {
      /// <summary>
      /// The ref sbyte is marshaled as a pointer to a single signed byte, and any value written
      /// there is copied back into the caller's variable.
      /// </summary>
      [MethodImpl(MethodImplOptions.InternalCall)]
      void ProfileModified(ref sbyte svProfilePath);
   }

   /// <summary>
   /// Mirrors the ProfileModified signature, including the ref sbyte, so a method that fits this
   /// delegate also fits the interface method. ComVisible(false) keeps the delegate from being
   /// exposed to COM.
   /// </summary>
   [ComVisible(false)]
   public delegate void _IProfNotifyEvents_ProfileModifiedEventHandler(ref sbyte svProfilePath);
}
