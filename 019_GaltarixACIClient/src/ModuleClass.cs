/*
 * Binds a COM coclass whose members are all property accessors. Each get_X reads a value from the
 * underlying component, and the matching set_X writes it, with both halves of a pair sharing one
 * DispId. The class has twelve such pairs and no other methods, so it serves as a set of values
 * held by the COM object. Strings travel as BSTRs, while the other properties travel as int or
 * bool. Every setter takes its argument by reference, so the value the component leaves in that
 * argument is written back into the caller's variable.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Galtarix.ACIClient
{
    /// <summary>
    /// No TypeLibType attribute is applied here. ComImport with the Guid still makes new
    /// ModuleClass() go through COM activation, and ClassInterfaceType.None exposes the members
    /// only through _Module and Module.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("804BC18D-E45A-4454-BE73-83DF079A429A")]
    [ComImport]
    public class ModuleClass : _Module, Module
    {
        /// <summary>
        /// Getters return the value directly: the runtime unwraps the COM retval and throws a
        /// COMException if the HRESULT reports failure.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027083)]
        public virtual extern int get_ProcessID();

        /// <summary>
        /// The int goes in by reference with [In][Out], so afterwards the caller's variable holds
        /// whatever the component left in it, which may differ from what was passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027083)]
        public virtual extern void set_ProcessID([In] [Out] ref int p0);

        /// <summary>
        /// The returned BSTR becomes a managed string, and the marshaller frees the native copy.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1745027082)]
        public virtual extern string get_Name();

        /// <summary>
        /// The string is marshalled to a BSTR on the way in and back to a managed string on the way
        /// out, which is assigned to the caller's variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027082)]
        public virtual extern void set_Name([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

        /// <summary>
        /// The getter and setter of one property must keep the same DispId, because IDispatch tells
        /// a read from a write by call flags, not by id. The DispIds here step down by one per
        /// property, from ProcessID to Deleted.
        /// </summary>
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1745027081)]
        public virtual extern string get_ModuleID();

        /// <summary>
        /// Attribute order differs from the neighbouring members but has no effect; [Out][In] means
        /// the same as [In][Out].
        /// </summary>
        [DispId(1745027081)]
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern void set_ModuleID([MarshalAs(UnmanagedType.BStr)] [Out] [In] ref string p0);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1745027080)]
        public virtual extern string get_Description();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027080)]
        public virtual extern void set_Description([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [SpecialName]
        [DispId(1745027079)]
        public virtual extern string get_VersionString();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027079)]
        public virtual extern void set_VersionString([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027078)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_IconFile();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027078)]
        public virtual extern void set_IconFile([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

        /// <summary>
        /// ImageIndex is a plain int with no range check on the managed side, so any limits are
        /// left to the component.
        /// </summary>
        [SpecialName]
        [DispId(1745027077)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern int get_ImageIndex();

        /// <summary>
        /// Passing by reference lets the component adjust the index it receives, and the caller's
        /// variable reflects that after the call.
        /// </summary>
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1745027077)]
        public virtual extern void set_ImageIndex([Out] [In] ref int p0);

        [SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1745027076)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern string get_Program();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027076)]
        public virtual extern void set_Program([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1745027075)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [SpecialName]
        public virtual extern string get_CLP();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027075)]
        public virtual extern void set_CLP([In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string p0);

        /// <summary>
        /// Like every string getter here, each read produces a new managed string from the BSTR, so
        /// compare values with string equality, not reference identity.
        /// </summary>
        [SpecialName]
        [DispId(1745027074)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_SetupProgram();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1745027074)]
        [SpecialName]
        public virtual extern void set_SetupProgram([Out] [In] [MarshalAs(UnmanagedType.BStr)] ref string p0);

        /// <summary>
        /// No MarshalAs is given, so the bool uses the COM interop default, VARIANT_BOOL.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [SpecialName]
        [DispId(1745027073)]
        public virtual extern bool get_Custom();

        /// <summary>
        /// The flag is passed by reference, so the component may change it, and the caller sees the
        /// resulting value afterwards.
        /// </summary>
        [SpecialName]
        [DispId(1745027073)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern void set_Custom([In] [Out] ref bool p0);

        /// <summary>
        /// MethodImpl and DispId share one attribute list here, which has the same effect as the
        /// separate lists elsewhere.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027072)]
        [SpecialName]
        public virtual extern bool get_Deleted();

        /// <summary>
        /// Last accessor pair in the class, carrying the lowest DispId of the set, which is shared
        /// with get_Deleted above.
        /// </summary>
        [SpecialName]
        [DispId(1745027072)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern void set_Deleted([Out] [In] ref bool p0);
    }
}
