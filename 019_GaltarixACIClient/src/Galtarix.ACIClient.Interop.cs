/*
 * Declares the managed view of a set of COM types: two event delegates, three underscore
 * interfaces, and the classes behind them. The three underscore interfaces describe polling
 * settings, a URL object and a write-only attribute value. Each public interface, such as clsURL,
 * derives from its underscore interface and names a class through CoClass, so `new clsURL()`
 * yields a clsURLClass instance. clsURLClass and dorvolinAttributeClass are ComImport, so each
 * call runs through extern runtime stubs to a COM object created from the class Guid.
 * clsPollingSettingsClass keeps its values in ordinary auto-properties. Strings cross the boundary
 * as BSTRs, and the URL setters take their argument by reference.
 */
using Galtarix.ACIClient;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Permissions;

namespace Galtarix.ACIClient
{
	/// <summary>
	/// ComVisible(false) keeps this delegate out of any type library exported from the assembly.
	/// Handlers receive no arguments.
	/// </summary>
	[ComVisible(false)]
	public delegate void __Client_LogUpdatedEventHandler();
	/// <summary>
	/// Because the message is passed by reference as an In/Out BSTR, a handler can replace it and
	/// the new text is marshaled back to the caller.
	/// </summary>
	[ComVisible(false)]
	public delegate void __Client_StatusEventHandler([In, Out, MarshalAs(UnmanagedType.BStr)] ref string strMessage);
	/// <summary>
	/// TypeLibType 4304 combines FDispatchable, FNonExtensible, FDual and FHidden. The interface is
	/// dual, so members bind by vtable slot in declaration order as well as by DispId. Reordering
	/// or inserting members would shift the slots seen by the COM side.
	/// </summary>
	[ComImport, Guid("E711D349-3B7D-4D58-BC8D-7DE2231F572E"), TypeLibType(4304)]
	public interface _clsPollingSettings
	{
		/// <summary>
		/// The settings are properties, as the administration dialogs (001) read and write them.
		/// PollingSettingsPresent: the client has polling settings from its central site.
		/// </summary>
		[DispId(1745027078)]
		bool CentralControl { get; set; }
		[DispId(1745027077)]
		DateTime RSAPollingStart { get; set; }
		[DispId(1745027076)]
		int RSAPollingInterval { get; set; }
		[DispId(1745027075)]
		int RSARetryInterval { get; set; }
		[DispId(1745027074)]
		int RSARetryMax { get; set; }
		[DispId(1745027073)]
		int RSAStatusPollingInterval { get; set; }
		[DispId(1745027072)]
		int InteractivePollingInterval { get; set; }
		/// <summary>
		/// Unlike the other members, this one has no DispId and is read-only here.
		/// clsPollingSettingsClass adds a setter that is reachable only through the class type.
		/// </summary>
		bool PollingSettingsPresent { get; }
	}
	[ComImport, TypeLibType(4304)]
	[Guid("733E4A9C-88A3-44BF-B4DD-B53A5328402C")]
	public interface _clsURL
	{
		/// <summary>
		/// Each get_/set_ pair shares one DispId, which is how COM joins them into a single
		/// property. The getter returns the string marshaled from a BSTR.
		/// </summary>
		[SpecialName]
		[DispId(1745027077)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_Protocol();
		/// <summary>
		/// The setter takes the value as an In/Out ref, so callers must pass a variable, and that
		/// variable may hold a changed value on return.
		/// </summary>
		[SpecialName, DispId(1745027077)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void set_Protocol([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName, DispId(1745027076)]
		bool get_IsSecure();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027076), SpecialName]
		void set_IsSecure([In, Out] ref bool p0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027075), SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_Host();
		[SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027075)]
		void set_Host([In, MarshalAs(UnmanagedType.BStr), Out] ref string p0);
		[SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.BStr)]
		[DispId(1745027074)]
		string get_Path();
		[SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027074)]
		void set_Path([In, MarshalAs(UnmanagedType.BStr), Out] ref string p0);
		[DispId(1745027073), SpecialName]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		int get_Port();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027073), SpecialName]
		void set_Port([In, Out] ref int p0);
		[SpecialName, DispId(1745027072)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_URL();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027072), SpecialName]
		void set_URL([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
	}
	[ComImport, Guid("42F18744-9E30-46EF-AD1A-671E49FC6443"), TypeLibType(4304)]
	public interface _dorvolinAttribute
	{
		/// <summary>
		/// UnmanagedType.Struct marshals the object as a VARIANT, so any boxed value type or COM
		/// object can be passed. With no getter, the value can be written but not read back through
		/// this interface.
		/// </summary>
		[SpecialName]
		[DispId(1745027072)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		void let_value([MarshalAs(UnmanagedType.Struct), In] object p0);
	}
	/// <summary>
	/// The coclass is reached as "new clsPollingSettings()" through the CoClass attribute on that
	/// interface. There is no COM here: a plain managed class, which Client.GetPollingSettings fills.
	/// </summary>
	[Guid("F225E579-4321-4E83-8020-6968FC58D3E6"), ClassInterface(ClassInterfaceType.None)]
	public class clsPollingSettingsClass : _clsPollingSettings, clsPollingSettings
	{
		/// <summary>
		/// These are plain auto-properties, so values start at false, DateTime.MinValue or 0 until
		/// a caller assigns them.
		/// </summary>
		public virtual bool CentralControl { get; set; }
		public virtual DateTime RSAPollingStart { get; set; }
		public virtual int RSAPollingInterval { get; set; }
		public virtual int RSARetryInterval { get; set; }
		public virtual int RSARetryMax { get; set; }
		public virtual int RSAStatusPollingInterval { get; set; }
		public virtual int InteractivePollingInterval { get; set; }
		/// <summary>
		/// This setter goes beyond the interface, which exposes only a getter for
		/// PollingSettingsPresent.
		/// </summary>
		public virtual bool PollingSettingsPresent { get; set; }
	}
	/// <summary>
	/// Creating this interface with new makes an instance of clsPollingSettingsClass.
	/// </summary>
	[ComImport, CoClass(typeof(clsPollingSettingsClass)), Guid("C99880D2-7FFE-414B-8AAD-4CB797F028D9")]
	public interface clsPollingSettings : _clsPollingSettings
	{
	}
	/// <summary>
	/// As a ComImport class, creating it makes the runtime activate the COM object registered under
	/// this Guid as its CLSID. FCanCreate marks it as creatable in the type library.
	/// </summary>
	[ComImport, ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("9DD2F357-4F51-490F-BCD4-CE477592FEC6")]
	public class clsURLClass : _clsURL, clsURL
	{
		/// <summary>
		/// These extern InternalCall methods have no managed body; the runtime forwards each call
		/// to the wrapped COM object through the _clsURL vtable.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027077), SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_Protocol();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027077), SpecialName]
		public virtual extern void set_Protocol([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027076), SpecialName]
		public virtual extern bool get_IsSecure();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027076), SpecialName]
		public virtual extern void set_IsSecure([In, Out] ref bool p0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027075), SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_Host();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027075), SpecialName]
		public virtual extern void set_Host([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027074), SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_Path();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027074), SpecialName]
		public virtual extern void set_Path([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027073), SpecialName]
		public virtual extern int get_Port();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027073), SpecialName]
		public virtual extern void set_Port([In, Out] ref int p0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027072), SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_URL();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027072), SpecialName]
		public virtual extern void set_URL([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
	}
	/// <summary>
	/// DefaultMember("Protocol") makes Protocol the default member for late-bound callers that use
	/// the object without naming a member.
	/// </summary>
	[DefaultMember("Protocol"), ComImport, CoClass(typeof(clsURLClass)), Guid("418915C8-249B-407C-87DB-B19F4859FB22")]
	public interface clsURL : _clsURL
	{
	}
	/// <summary>
	/// Unlike clsURLClass, this class does not carry FCanCreate. It is still created through new
	/// dorvolinAttribute via the CoClass attribute.
	/// </summary>
	[ComImport, Guid("EDACFF48-A15E-465D-8BB6-095835C045F9"), ClassInterface(ClassInterfaceType.None)]
	public class dorvolinAttributeClass : _dorvolinAttribute, dorvolinAttribute
	{
		/// <summary>
		/// The call is forwarded through the _dorvolinAttribute vtable, with the argument converted
		/// to a VARIANT on the way in.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1745027072), SpecialName]
		public virtual extern void let_value([MarshalAs(UnmanagedType.Struct), In] object p0);
	}
	/// <summary>
	/// Through CoClass, `new dorvolinAttribute()` creates a dorvolinAttributeClass and returns it
	/// typed as this interface.
	/// </summary>
	[ComImport, Guid("42F52216-A47C-4CDA-8E52-A6E7261757DA"), CoClass(typeof(dorvolinAttributeClass))]
	public interface dorvolinAttribute : _dorvolinAttribute
	{
	}
}
