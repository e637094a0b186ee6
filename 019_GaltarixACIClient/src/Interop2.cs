/*
 * Declares the managed COM bindings for a creatable remote-site upgrade object and a hidden dual
 * settings interface. Every member is an extern stub with no managed body: the runtime forwards
 * each call to the registered COM component identified by the Guid and matches members on the COM
 * side by DispId. Arguments travel as BSTRs, ints or COM interface pointers.
 */
using Galtarix.IKdoLib;
using Galtarix.VBA.Interop;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galtarix.ACIClient
{
    /// <summary>
    /// FCanCreate marks the coclass as creatable, so new RemoteSiteUpgradeClass() goes through COM
    /// activation with the Guid below. ClassInterfaceType.None means no extra class interface is
    /// generated, and callers reach the members only through the two implemented interfaces.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("913D9FD5-C8AA-466D-BBA5-769C7C38EE56")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class RemoteSiteUpgradeClass : _RemoteSiteUpgrade, RemoteSiteUpgrade
    {
        /// <summary>
        /// InternalCall with MethodCodeType.Runtime gives the method no IL body; the call goes
        /// through COM, and a failing HRESULT surfaces as a COMException. Both strings are
        /// converted to BSTRs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1610809344)]
        public virtual extern void MoveOldACICSetData([In] [MarshalAs(UnmanagedType.BStr)] string strPath, [In] [MarshalAs(UnmanagedType.BStr)] string strStationID);

        /// <summary>
        /// The Collection is passed as a COM interface pointer, so any changes the component makes
        /// to it are visible to the caller afterwards.
        /// </summary>
        [DispId(1610809345)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern void ConvertOldTIDs([In] [MarshalAs(UnmanagedType.Interface)] Collection oCol);

        /// <summary>
        /// The int is the COM method's retval; the runtime consumes the HRESULT itself.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1610809346)]
        public virtual extern int MarkPendingStats();

        [DispId(1610809347)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern string DownloadClass();

        /// <summary>
        /// Source comes first and destination second. Swapping the two KdoDatabase arguments still
        /// compiles because both have the same type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1610809350)]
        public virtual extern void ConvertAcisRPolling([In] [MarshalAs(UnmanagedType.Interface)] KdoDatabase oKdoDbSrouce, [In] [MarshalAs(UnmanagedType.Interface)] KdoDatabase oKdoDbDest);

        [DispId(1610809351)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern void ConvertAcisRProperty([In] [MarshalAs(UnmanagedType.Interface)] KdoDatabase oKdoDbSrouce, [In] [MarshalAs(UnmanagedType.Interface)] KdoDatabase oKdoDbDest);

        /// <summary>
        /// Same source and destination order as the two methods above, plus an int passed by value.
        /// </summary>
        [DispId(1610809352)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern void ConvertAcisRTransfer([In] [MarshalAs(UnmanagedType.Interface)] KdoDatabase oKdoDbSrouce, [In] [MarshalAs(UnmanagedType.Interface)] KdoDatabase oKdoDbDest, [In] int lOldKCVersionNum);
    }

    /// <summary>
    /// FDual and FDispatchable let clients bind either through the vtable or through IDispatch by
    /// DispId. FHidden keeps the interface out of type-library browsers, and FNonExtensible limits
    /// late-bound calls to the members listed here.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible)]
    [ComImport]
    [Guid("7B91F325-12D1-46F2-9579-209ECA51E978")]
    public interface _ACIServerSettings
    {
        /// <summary>
        /// The get_ and set_ pair forms one COM property, which is why both share a DispId;
        /// SpecialName marks them as accessors.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027072)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Collection get_RemoteModules();

        /// <summary>
        /// The Collection is passed by reference with [In][Out], so the interface pointer the
        /// component leaves in it is written back into the caller's variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027072)]
        void set_RemoteModules([Out] [In] [MarshalAs(UnmanagedType.Interface)] ref Collection p0);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1610809347)]
        void ReadSettings([In] [MarshalAs(UnmanagedType.BStr)] string strFileName);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1610809348)]
        void WriteSettings([In] [MarshalAs(UnmanagedType.BStr)] string strFileName);

        /// <summary>
        /// strAscentPath is in and out by reference, so whatever string the component leaves in it
        /// replaces the caller's value after the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(1610809349)]
        Collection GetModules([Out] [In] [MarshalAs(UnmanagedType.BStr)] ref string strAscentPath);

        /// <summary>
        /// Like GetModules, the ID argument is by reference and may come back changed; the bool
        /// result comes from the COM retval.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1610809350)]
        bool IsRemote([Out] [In] [MarshalAs(UnmanagedType.BStr)] ref string strModuleID);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1610809351)]
        void RemoteModulesClear();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1610809352)]
        void RemoteModulesAdd([In] [MarshalAs(UnmanagedType.BStr)] string strModuleID);
    }
}
