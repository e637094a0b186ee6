/*
 * Provides the managed side of an SNMP MIB module. It tracks native DLL-entry and startup state,
 * and drives module initialization and app-domain unload around a shared counter, cx. Each load
 * stage first writes its failure message into a GCHandle stored in a native struct's first 32-bit
 * slot, so that a failure can report where loading stopped. A reference-counted lock gates the
 * setup of the exit-callback tables. The remaining helpers move MIB values into SNMP variable
 * bindings with inetmib1 allocation, dispatch requests by PDU type, forward trap events between
 * processes, and ask WMI about services and processes. Initialize must run before DomainUnload or
 * Cleanup, so that their decrement of cx matches its increment.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Security;
using System.Security.Permissions;
using System.Threading;
using b;
using ACSvcUtl;
using ACLog;
using System.Management;
using ROOT.GALTARIX.CAPTURE;
using ROOT.GALTARIX.CAPTURE.GaltarixCapture;
using ROOT.GALTARIX.CAPTURE.AdminCommands;
using ROOT.CIMV2.Win32;
using ACLicClnt;
using System.Resources;
using Microsoft.Win32;
using ROOT.CIMV2.Win32.JobObject;
using System.ServiceProcess;

#region "TopOfFile"

[assembly: AssemblyVersion("6.0.0.0")]
[assembly: ComCompatibleVersion(1, 0, 3300, 0)]
[assembly: ComVisible(false)]
[assembly: Guid("ac76abfa-b86f-4297-aed9-2c59497d8998")]
[assembly: PermissionSet(SecurityAction.RequestMinimum, Name = "FullTrust")]

#endregion
#pragma warning disable

internal partial class Module1
{
	/// <summary>
	/// Set to 1 by the first DomainUnload that passes its guard, via Interlocked.Exchange, so that
	/// later unload notifications do nothing; ResetModuleUninitialized puts it back to 0.
	/// </summary>
	[FixedAddressValueType]
	internal static int isModuleUninitialized;

	/// <summary>
	/// One of four Progress.State fields that the Reset methods below set back to state 0; no shown
	/// method advances them.
	/// </summary>
	[FixedAddressValueType]
	internal static Progress.State timeoutInitState;

	/// <summary>
	/// Cleared by ResetNativeStateInitialized; no shown method sets it to true.
	/// </summary>
	[FixedAddressValueType]
	internal static bool isNativeStateInitialized;

	[FixedAddressValueType]
	internal static Progress.State notificationOidInitState;

	/// <summary>
	/// DomainUnload acts only while this is nonzero; ResetModuleInitialized zeroes it, and no shown
	/// method sets it.
	/// </summary>
	[FixedAddressValueType]
	internal static int isModuleInitialized;

	[FixedAddressValueType]
	internal static Progress.State controlPacketOidInitState;

	[FixedAddressValueType]
	internal static Progress.State extendedOidInitState;

	/// <summary>
	/// Capacity of the app-domain exit table; _initatexit_app_domain sets it to 32, matching its
	/// 128-byte block of four-byte slots.
	/// </summary>
	[FixedAddressValueType]
	internal static uint __exit_list_size_app_domain;

	/// <summary>
	/// Start of the app-domain exit table, kept in _encode_pointer form, so it must pass through
	/// _decode_pointer before it is dereferenced.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static delegate*<void>* __onexitbegin_app_domain;

	/// <summary>
	/// End of the used part of the table; right after _initatexit_app_domain it equals the start,
	/// meaning the table holds no entries yet.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static delegate*<void>* __onexitend_app_domain;

	/// <summary>
	/// Raw GCHandle value for the lock object, or null; GetLockHandle turns it back into a
	/// GCHandle, and both SetLockObject and AddLockRef zero it before calling ic.
	/// </summary>
	[FixedAddressValueType]
	internal unsafe static void* lockObjectHandle;

	/// <summary>
	/// Counts AddLockRef calls not yet matched by RemoveLockRef or ReleaseLockRef; reaching 0
	/// triggers ig(). It is a plain int, changed without Interlocked.
	/// </summary>
	[FixedAddressValueType]
	internal static int lockRefCount;

	/// <summary>
	/// Unlike most declarations below it carries no DllImport, so its target is not named by a DLL
	/// here.
	/// </summary>
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void* _getFiberPtrId();

	[DllImport("MSVCR90.DLL", EntryPoint = "_amsg_exit", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern void _amsg_exit(int _param0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void __security_init_cookie();

	[DllImport("MSVCR90.DLL", EntryPoint = "Sleep", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern void Sleep(uint _param0);

	/// <summary>
	/// Two overloads share the ReportModuleLoadFailure entry point; Initialize uses the
	/// message-and-exception form, with the text last stored in the GC root.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("ACLog.dll", EntryPoint = "ReportModuleLoadFailure", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	public static extern void ReportModuleLoadFailure(string _param0, Exception _param1);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("ACLog.dll", EntryPoint = "ReportModuleLoadFailure", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern void ReportModuleLoadFailure(string _param0);

	[DllImport("ACLog.dll", EntryPoint = "InvokeNativeHandler", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void InvokeNativeHandler();

	/// <summary>
	/// Cleanup calls this when unwinding a failed load throws again, passing the original exception
	/// first and the new one second.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("ACLog.dll", EntryPoint = "ReportNestedModuleLoadFailure", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	public static extern void ReportNestedModuleLoadFailure(Exception _param0, Exception _param1);

	/// <summary>
	/// InitializeUninitializer registers DomainUnload through this import.
	/// </summary>
	[DllImport("ACLog.dll", EntryPoint = "RegisterUnloadHandler", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void RegisterUnloadHandler(EventHandler _param0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("ACLog.dll", EntryPoint = "_cexit", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	public static extern void _cexit();

	[DllImport("ACLog.dll", EntryPoint = "@terminate@0", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern void terminate();

	[DllImport("MSVCR90.DLL", EntryPoint = "_encode_pointer", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void* _encode_pointer(void* _param0);

	[DllImport("MSVCR90.DLL", EntryPoint = "_decode_pointer", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern unsafe void* _decode_pointer(void* _param0);

	[DllImport("MSVCR90.DLL", EntryPoint = "_encoded_null", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern unsafe void* _encoded_null();

	[DllImport("MSVCR90.DLL", EntryPoint = "__FrameUnwindFilter", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern unsafe int __FrameUnwindFilter(_EXCEPTION_POINTERS* _param0);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("inetmib1.dll", EntryPoint = "SnmpUtilOidCmp@8", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	public static extern unsafe int SnmpUtilOidCmp(AsnObjectIdentifier* octetString1, AsnObjectIdentifier* octetString2);

	/// <summary>
	/// Compares only the first nSubIds sub-identifiers; CompareMibOid relies on this for prefix
	/// matches.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("inetmib1.dll", EntryPoint = "SnmpUtilOidNCmp@12", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe int SnmpUtilOidNCmp(AsnObjectIdentifier* octetString1, AsnObjectIdentifier* octetString2, uint nSubIds);

	[DllImport("MSVCR90.DLL", EntryPoint = "_purecall", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern int _purecall();

	[DllImport("MSVCR90.DLL", EntryPoint = "free", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void free(void* _param0);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("MSVCR90.DLL", EntryPoint = "memcpy", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void* memcpy(void* _param0, void* _param1, uint _param2);

	/// <summary>
	/// Buffers handed back inside variable bindings come from here, while malloc and free serve
	/// only the temporary copies made in this class.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("inetmib1.dll", EntryPoint = "SnmpUtilMemAlloc@4", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	public static extern unsafe void* SnmpUtilMemAlloc(uint nBytes);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("MSVCR90.DLL", EntryPoint = "malloc", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void* malloc(uint _param0);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("kernel32.dll", EntryPoint = "WideCharToMultiByte@32", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe int WideCharToMultiByte(uint CodePage, uint dwFlags, char* lpWideCharStr, int cchWideChar, sbyte* lpMultiByteStr, int cchMultiByte, sbyte* lpDefaultChar, int* lpUsedDefaultChar);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("MSVCR90.DLL", EntryPoint = "wcslen", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	public static extern unsafe uint wcslen(char* _param0);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("inetmib1.dll", EntryPoint = "SnmpUtilOidFree@4", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	public static extern unsafe void SnmpUtilOidFree(AsnObjectIdentifier* octetString);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("inetmib1.dll", EntryPoint = "SnmpUtilOidAppend@8", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe int SnmpUtilOidAppend(AsnObjectIdentifier* octetString1, AsnObjectIdentifier* octetString2);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("MSVCR90.DLL", EntryPoint = "delete", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern unsafe void delete(void* _param0);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("inetmib1.dll", EntryPoint = "SnmpUtilOidCpy@8", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	public static extern unsafe int SnmpUtilOidCpy(AsnObjectIdentifier* octetString1, AsnObjectIdentifier* octetString2);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("msvcrt.dll", EntryPoint = "__CxxUnregisterExceptionObject", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	public static extern unsafe void __CxxUnregisterExceptionObject(void* _param0, int _param1);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("msvcrt.dll", EntryPoint = "__CxxQueryExceptionSize", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	public static extern int __CxxQueryExceptionSize();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("msvcrt.dll", EntryPoint = "__CxxDetectRethrow", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	public static extern unsafe int __CxxDetectRethrow(void* _param0);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("msvcrt.dll", EntryPoint = "__CxxRegisterExceptionObject", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe int __CxxRegisterExceptionObject(void* _param0, void* _param1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("MSVCR90.DLL", EntryPoint = "__CxxExceptionFilter", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	public static extern unsafe int __CxxExceptionFilter(void* _param0, void* _param1, int _param2, void* _param3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("kernel32.dll", EntryPoint = "LocalFree@4", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	public static extern unsafe void* LocalFree(void* _param0);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("OLEAUT32.DLL", EntryPoint = "VariantCopy@8", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	public static extern unsafe int VariantCopy(tagVARIANT* _param0, tagVARIANT* _param1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("OLEAUT32.DLL", EntryPoint = "VariantInit@4", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	public static extern unsafe void VariantInit(tagVARIANT* _param0);

	[DllImport("ole32.dll", EntryPoint = "InterlockedIncrement@4", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe int InterlockedIncrement(int* _param0);

	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern void _com_issue_error(int _param0);

	[DllImport("KERNEL32.dll", EntryPoint = "@GetTickCount@0", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern uint GetTickCount();

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	[DllImport("KERNEL32.dll", EntryPoint = "CloseHandle@4", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	public static extern unsafe int CloseHandle(void* hObject);

	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("inetmib1.dll", EntryPoint = "SnmpSvcGetUptime@0", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[SuppressUnmanagedCodeSecurity]
	public static extern uint SnmpSvcGetUptime();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("KERNEL32.dll", EntryPoint = "CreateEventW@16", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	public static extern unsafe void* CreateEventW(_SECURITY_ATTRIBUTES* lpEventAttributes, int bManualReset, int bInitialState, char* lpName);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("ADVAPI32.dll", EntryPoint = "ConvertStringSecurityDescriptorToSecurityDescriptorW@16", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	public static extern unsafe int ConvertStringSecurityDescriptorToSecurityDescriptorW(char* StringSecurityDescriptor, uint StringSDRevision, void** SecurityDescriptor, uint* SecurityDescriptorSize);

	[SuppressUnmanagedCodeSecurity]
	[DllImport("KERNEL32.dll", EntryPoint = "SetEvent@4", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	public static extern unsafe int SetEvent(void* hEvent);

	/// <summary>
	/// GlobalTrapHandler passes uint.MaxValue as dwMilliseconds, the Win32 INFINITE timeout.
	/// </summary>
	[DllImport("KERNEL32.dll", EntryPoint = "WaitForSingleObject@8", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe uint WaitForSingleObject(void* hHandle, uint dwMilliseconds);

	/// <summary>
	/// The "@" prefix lets C# use the keyword new as the name of this allocation import.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[DllImport("AgentMIB.dll", EntryPoint = "new", SetLastError = true, CallingConvention = CallingConvention.Cdecl)]
	[SuppressUnmanagedCodeSecurity]
	public static extern unsafe void* @new(uint _param0);

    /// <summary>
    /// Returns true unless __native_dllmain_reason is uint.MaxValue, the value treated here as
    /// meaning no DllMain call is in progress.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsInDllMain()
    {
        int num;
        if (__native_dllmain_reason == uint.MaxValue)
        {
            num = 0;
        }
        else
        {
            num = 1;
        }
        // The int-to-byte step only turns 0 or 1 into a bool; the same pattern repeats in the
        // checks below.
        return (byte)num != 0;
    }

    /// <summary>
    /// True only during a process-attach notification, reason 1, which is DLL_PROCESS_ATTACH in the
    /// Windows loader.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsInProcessAttach()
    {
        return (byte)((__native_dllmain_reason == 1u) ? 1 : 0) != 0;
    }

    /// <summary>
    /// True only for reason 0, the Windows DLL_PROCESS_DETACH value.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsInProcessDetach()
    {
        return (byte)((__native_dllmain_reason == 0u) ? 1 : 0) != 0;
    }

    /// <summary>
    /// Applies the same uint.MaxValue test as IsInDllMain, but to __native_vcclrit_reason.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsInVcclrit()
    {
        int num;
        if (__native_vcclrit_reason == uint.MaxValue)
        {
            num = 0;
        }
        else
        {
            num = 1;
        }
        return (byte)num != 0;
    }

    /// <summary>
    /// Managed code is allowed outside DllMain, or whenever __native_vcclrit_reason is set; inside
    /// DllMain it is allowed only when the reason is neither attach (1) nor detach (0). Example:
    /// reason 2 gives true, reason 1 gives false.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsSafeForManagedCode()
    {
        int num;
        if (__native_dllmain_reason == uint.MaxValue)
        {
            num = 0;
        }
        else
        {
            num = 1;
        }
        if ((byte)num == 0)
        {
            return true;
        }
        int num2;
        if (__native_vcclrit_reason == uint.MaxValue)
        {
            num2 = 0;
        }
        else
        {
            num2 = 1;
        }
        if ((byte)num2 != 0)
        {
            return true;
        }
        int num3;
        if ((byte)((__native_dllmain_reason == 1u) ? 1 : 0) == 0 && (byte)((__native_dllmain_reason == 0u) ? 1 : 0) == 0)
        {
            num3 = 1;
        }
        else
        {
            num3 = 0;
        }
        return (byte)num3 != 0;
    }

    /// <summary>
    /// Returns 0 for any cookie without reading it; the KeepAlive call does not affect the result.
    /// </summary>
    internal unsafe static int DoNothing(void* cookie)
    {
        GC.KeepAlive(int.MaxValue);
        return 0;
    }

    /// <summary>
    /// True when gt() holds and cu is false, or when gu() holds, cw is false and
    /// __native_startup_state is 0; for example, gt() true with cu already true falls through to
    /// the second test.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool NeedsInitialization()
    {
        int num;
        if ((gt() && !cu) || (gu() && !cw && (int)__native_startup_state == 0))
        {
            num = 1;
        }
        else
        {
            num = 0;
        }
        return (byte)num != 0;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool NeedsUninitialization()
    {
        return cv;
    }

    /// <summary>
    /// Zeroing this closes DomainUnload's guard, so unload notifications do nothing until the flag
    /// becomes nonzero again.
    /// </summary>
    internal static void ResetModuleInitialized()
    {
        isModuleInitialized = 0;
    }

    /// <summary>
    /// Lets a later DomainUnload get past its Interlocked.Exchange once more.
    /// </summary>
    internal static void ResetModuleUninitialized()
    {
        isModuleUninitialized = 0;
    }

    internal static void ResetNativeStateInitialized()
    {
        isNativeStateInitialized = false;
    }

    internal static void ResetControlPacketOidInitState()
    {
        controlPacketOidInitState = (Progress.State)0;
    }

    internal static void ResetNotificationOidInitState()
    {
        notificationOidInitState = (Progress.State)0;
    }

    internal static void ResetExtendedOidInitState()
    {
        extendedOidInitState = (Progress.State)0;
    }

    internal static void ResetTimeoutInitState()
    {
        timeoutInitState = (Progress.State)0;
    }

    /// <summary>
    /// The message goes into the GC root before gx() runs, so a failure reported from this step
    /// reads back text naming the default-appdomain stage.
    /// </summary>
    internal unsafe static void InitializeDefaultAppDomain(LanguageSupport* s)
    {
        AssignGcRoot((e*)s, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        gx();
    }

    [DebuggerStepThrough]
    internal unsafe static void InitializeUninitializer(LanguageSupport* s)
    {
        // Same order as above: the stage message is stored first, then DomainUnload is registered
        // for unload events.
        AssignGcRoot((e*)s, "The C++ module failed to load during registration for the unload events.\n");
        RegisterUnloadHandler(DomainUnload);
    }

    internal static void UninitializeAppDomain()
    {
        _app_exit_callback();
    }

    /// <summary>
    /// Tears down state in a fixed order: exit callbacks first, _cexit only while df is set, and cw
    /// last. Clearing df means a repeated call skips _cexit and the startup-state reset.
    /// </summary>
    internal unsafe static int UninitializeDefaultDomain(void* cookie)
    {
        _exit_callback();
        cu = false;
        if (df)
        {
            _cexit();
            __native_startup_state = (__enative_startup_state)0;
            df = false;
        }
        cw = false;
        return 0;
    }

    /// <summary>
    /// The Exchange returns the previous value, so among repeated or concurrent unload events only
    /// the first one sees 0 and runs the body.
    /// </summary>
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [PrePrepareMethod]
    internal static void DomainUnload(object source, EventArgs arguments)
    {
        if (isModuleInitialized != 0 && Interlocked.Exchange(ref isModuleUninitialized, 1) == 0)
        {
            // The decrement's outcome is captured before the callbacks run, and ho() runs only for
            // the call that brings cx to 0: cx 1 to 0 runs it, cx 2 to 1 does not.
            bool flag = Interlocked.Decrement(ref cx) == 0;
            _app_exit_callback();
            if (flag)
            {
                ho();
            }
        }
    }

    /// <summary>
    /// Undoes the cx increment from a failed Initialize. An exception during this unwinding is
    /// reported together with the original one and does not propagate.
    /// </summary>
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [DebuggerStepThrough]
    internal unsafe static void Cleanup(LanguageSupport* s, Exception innerException)
    {
        try
        {
            bool flag = Interlocked.Decrement(ref cx) == 0;
            UninitializeAppDomain();
            if (flag)
            {
                ho();
            }
        }
        catch (Exception ex)
        {
            ReportNestedModuleLoadFailure(innerException, ex);
        }
    }

    /// <summary>
    /// Stores a stage message, increments cx, then calls hl(s). A throw is reported through
    /// ReportModuleLoadFailure with whatever message the GC root holds at that moment, after
    /// Cleanup has run if cx was already incremented.
    /// </summary>
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [DebuggerStepThrough]
    internal unsafe static void Initialize(LanguageSupport* s)
    {
        bool flag = false;
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            AssignGcRoot((e*)s, "The C++ module failed to load.\n");
            // The increment and the flag set sit in the finally block of an empty try inside a
            // constrained region, so a thread abort cannot fall between them and leave cx raised
            // without flag recording it.
            RuntimeHelpers.PrepareConstrainedRegions();
            try
            {
            }
            finally
            {
                Interlocked.Increment(ref cx);
                flag = true;
            }
            hl(s);
        }
        catch (Exception innerException)
        {
            // flag keeps Cleanup from decrementing cx when the failure came before the increment.
            if (flag)
            {
                Cleanup(s, innerException);
            }
            // Reads back the message last assigned by any stage, so the report names the stage
            // where loading stopped.
            ReportModuleLoadFailure(GetGcRootValue((e*)s), innerException);
        }
    }

    /// <summary>
    /// Sets up only the GC root slot and returns the same pointer.
    /// </summary>
    internal unsafe static b.LanguageSupport* ConstructLanguageSupport(LanguageSupport* s)
    {
        ConstructGcRoot((e*)s);
        return s;
    }

    internal unsafe static void DestructLanguageSupport(LanguageSupport* s)
    {
        DestructGcRoot((e*)s);
    }

    /// <summary>
    /// Allocates a normal GCHandle with no target and stores its value in the first 32 bits of s;
    /// AssignGcRoot sets the target later, and DestructGcRoot frees the handle.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static e* ConstructGcRoot(e* s)
    {
        // The handle value passes through an int, so the round trip through *(int*)s holds only
        // while that value fits in 32 bits.
        IntPtr intPtr = (IntPtr)GCHandle.Alloc(null);
        *(int*)s = (int)(void*)intPtr;
        return s;
    }

    [DebuggerStepThrough]
    internal unsafe static void DestructGcRoot(e* s)
    {
        IntPtr intPtr = new IntPtr(*(int*)s);
        GCHandle gchandle = (GCHandle)intPtr;
        gchandle.Free();
        *(int*)s = 0;
    }

    /// <summary>
    /// Replaces the target in place and keeps the same handle, so the slot value does not change
    /// between ConstructGcRoot and DestructGcRoot.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static e* AssignGcRoot(e* s, string value)
    {
        IntPtr intPtr = new IntPtr(*(int*)s);
        GCHandle gchandle = (GCHandle)intPtr;
        gchandle.Target = value;
        return s;
    }

    /// <summary>
    /// Casts the target to string, so it is meaningful only after AssignGcRoot; a null target
    /// yields null.
    /// </summary>
    internal unsafe static string GetGcRootValue(e* s)
    {
        IntPtr intPtr = new IntPtr(*(int*)s);
        GCHandle gchandle = (GCHandle)intPtr;
        return (string)gchandle.Target;
    }

    /// <summary>
    /// Returns the GCHandle boxed as a ValueType, or null when no handle pointer is stored; callers
    /// unbox it before use.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static ValueType GetLockHandle()
    {
        if (lockObjectHandle != null)
        {
            IntPtr intPtr = new IntPtr(lockObjectHandle);
            return (ValueType)GCHandle.FromIntPtr(intPtr);
        }
        return null;
    }

    [DebuggerStepThrough]
    internal unsafe static void SetLockObject(object value)
    {
        lockObjectHandle = (void*)0;
        ic(value);
    }

    /// <summary>
    /// Availability depends only on ie() returning non-null, not on lockObjectHandle.
    /// </summary>
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsLockAvailable()
    {
        int num;
        if (ie() == null)
        {
            num = 0;
        }
        else
        {
            num = 1;
        }
        return (byte)num != 0;
    }

    /// <summary>
    /// When no lock object exists, a fresh object is installed and the count restarts at 0, so the
    /// first call leaves lockRefCount at 1; later calls only add 1.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static void AddLockRef()
    {
        if (!IsLockAvailable())
        {
            object value = new object();
            lockObjectHandle = (void*)0;
            ic(value);
            lockRefCount = 0;
        }
        lockRefCount++;
    }

    /// <summary>
    /// ig() runs only on the exact step to 0.
    /// </summary>
    [DebuggerStepThrough]
    internal static void RemoveLockRef()
    {
        lockRefCount--;
        if (lockRefCount == 0)
        {
            ig();
        }
    }

    /// <summary>
    /// Monitor.Enter and Monitor.Exit throw ArgumentNullException when ie() is null; TryEnterLock
    /// and TryExitLock check availability first.
    /// </summary>
    [DebuggerStepThrough]
    internal static void EnterLock()
    {
        System.Threading.Monitor.Enter(ie());
    }

    [DebuggerStepThrough]
    internal static void ExitLock()
    {
        System.Threading.Monitor.Exit(ie());
    }

    /// <summary>
    /// Returns false at once when no lock object exists; otherwise it blocks until the monitor is
    /// acquired, so true means the lock is held.
    /// </summary>
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryEnterLock()
    {
        bool result = false;
        if (IsLockAvailable())
        {
            System.Threading.Monitor.Enter(ie());
            result = true;
        }
        return result;
    }

    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryExitLock()
    {
        bool result = false;
        if (IsLockAvailable())
        {
            System.Threading.Monitor.Exit(ie());
            result = true;
        }
        return result;
    }

    /// <summary>
    /// Adds a reference, then reports whether a lock object exists; both exit-table initializers
    /// below depend on its result.
    /// </summary>
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool InitializeLock()
    {
        AddLockRef();
        return IsLockAvailable();
    }

    [DebuggerStepThrough]
    internal static void ReleaseLockRef()
    {
        lockRefCount--;
        if (lockRefCount == 0)
        {
            ig();
        }
    }

    /// <summary>
    /// Allocates 128 bytes (32 four-byte slots), stores the encoded pointer in both dk and dl, puts
    /// 32 in dj and returns 1. When InitializeLock reports no lock it allocates nothing and returns
    /// 0.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static int _initatexit_m()
    {
        bool flag = true;
        int result = 0;
        if (InitializeLock() == flag)
        {
            // Marshal.AllocHGlobal throws OutOfMemoryException on failure and does not return
            // zero.
            IntPtr ptr = Marshal.AllocHGlobal(128);
            dk = (delegate*<void>*)_encode_pointer(ptr.ToPointer());
            dl = dk;
            dj = 32u;
            result = 1;
        }
        return result;
    }

    /// <summary>
    /// Same allocation for the app-domain table, but it returns 1 even when the lock check fails
    /// and nothing was allocated.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static int _initatexit_app_domain()
    {
        bool flag = true;
        if (InitializeLock() == flag)
        {
            IntPtr ptr = Marshal.AllocHGlobal(128);
            __onexitbegin_app_domain = (delegate*<void>*)_encode_pointer(ptr.ToPointer());
            __onexitend_app_domain = __onexitbegin_app_domain;
            __exit_list_size_app_domain = 32u;
        }
        return 1;
    }

    [DebuggerStepThrough]
    internal static ModuleHandle GetThisModuleHandle()
    {
        return typeof(b.ThisModule).Module.ModuleHandle;
    }

    /// <summary>
    /// The argument is never called: its value is read as a metadata method token, resolved in this
    /// module to a method handle, and that method's native entry address is returned. A token that
    /// names no method in the module makes ResolveMethodHandle throw.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static delegate*<void*> ResolveMethodPointer(delegate*<void*> methodToken)
    {
        IntPtr functionPointer = GetThisModuleHandle().ResolveMethodHandle((int)(void*)methodToken).GetFunctionPointer();
        return (delegate*<void*>)functionPointer.ToPointer();
    }

    /// <summary>
    /// The CMibAction starts with its own AsnObjectIdentifier. When the byte at offset 8 is
    /// nonzero, only the first idLength sub-ids are compared, which makes the action a prefix
    /// match: action 1.3.6 then returns 0 for query 1.3.6.1.4. The result is negative, 0 or
    /// positive, as SNMP OID comparison gives.
    /// </summary>
    internal unsafe static int CompareMibOid(CMibAction* pmibAction, AsnObjectIdentifier* pObjid)
    {
        int result = 0;
        if (*((byte*)pmibAction + 8) != 0)
        {
            result = SnmpUtilOidNCmp(pObjid, (AsnObjectIdentifier*)pmibAction, *(uint*)pmibAction);
        }
        else
        {
            result = SnmpUtilOidCmp(pObjid, (AsnObjectIdentifier*)pmibAction);
        }
        return result;
    }

    /// <summary>
    /// Hands the whole list to ks and returns its status unchanged.
    /// </summary>
    internal unsafe static int ResolveVarBindList(SnmpVarBindList* pVarBindList)
    {
        int result = ks(pVarBindList);
        return result;
    }

    internal unsafe static uint CopyMibEntryOid(CMibEntry* pmibEntry, SnmpVarBind* pVarBind)
    {
        // The entry's OID starts at offset 4 and is copied into the binding's name, the first
        // field of SnmpVarBind.
        uint result = (uint)SnmpUtilOidCpy((AsnObjectIdentifier*)pVarBind, (AsnObjectIdentifier*)((byte*)pmibEntry + 4));
        return result;
    }

    internal unsafe static void DestructUintMibEntry(CUintMibEntry* pmibEntry)
    {
        ja((CMibEntry*)pmibEntry);
    }

    /// <summary>
    /// The uint value lives at offset 20 of the entry; GetUintMibValue reads it from there.
    /// </summary>
    internal unsafe static void SetUintMibValue(CUintMibEntry* pmibEntry, uint argValue)
    {
        *(int*)((byte*)pmibEntry + 20) = (int)argValue;
    }

    /// <summary>
    /// Copies the stored value into the binding's value slot at offset 12 and always returns 0; the
    /// ASN type byte at offset 8 is not written here.
    /// </summary>
    internal unsafe static uint GetUintMibValue(CUintMibEntry* pmibEntry, SnmpVarBind* pVarBind)
    {
        *(int*)((byte*)pVarBind + 12) = *(int*)((byte*)pmibEntry + 20);
        uint result = 0u;
        return result;
    }

    /// <summary>
    /// Keeps a copy of the string in unmanaged UTF-16 memory at offset 20; a null string stores 0,
    /// which GetUnicodeStringMibValue turns into an ASN.1 NULL value.
    /// </summary>
    internal unsafe static void SetUnicodeStringMibValue(CUnicodeStringMibEntry* pmibEntry, string argValue)
    {
        if (argValue != null)
        {
            IntPtr ptr = Marshal.StringToHGlobalUni(argValue);
            *(void**)((byte*)pmibEntry + 20) = ptr.ToPointer();
        }
        else
        {
            *(int*)((byte*)pmibEntry + 20) = 0;
        }
    }

    /// <summary>
    /// Converts the stored UTF-16 text to UTF-8 and returns it as an octet string in an
    /// SnmpUtilMemAlloc buffer. The result becomes 0 only after that buffer is allocated and
    /// filled; otherwise it stays 5.
    /// </summary>
    internal unsafe static uint GetUnicodeStringMibValue(CUnicodeStringMibEntry* pmibEntry, SnmpVarBind* pVarBind)
    {
        uint result = 5u;
        sbyte* lpMultiByteStr = null;
        uint num = 0u;
        uint cchWideChar = 0u;
        // A null pointer sets the type byte to 5, the ASN.1 NULL tag; otherwise it is 4, the OCTET
        // STRING tag.
        if (*(void**)((byte*)pmibEntry + 20) == null)
        {
            *(sbyte*)((byte*)pVarBind + 8) = 5;
        }
        else
        {
            *(sbyte*)((byte*)pVarBind + 8) = 4;
            // wcslen excludes the terminator, so the converted bytes carry no trailing zero.
            cchWideChar = wcslen(*(char**)((byte*)pmibEntry + 20));
            // First pass: with a null buffer and size 0, the call only returns the byte count
            // needed. Code page 65001 is UTF-8, so for example "né" is 2 UTF-16 characters but 3
            // bytes.
            num = (uint)WideCharToMultiByte(65001U, 0U, *(char**)((byte*)pmibEntry + 20), (int)cchWideChar, lpMultiByteStr, (int)num, null, null);
            lpMultiByteStr = (sbyte*)malloc(num);
            // Second pass writes into a malloc buffer of exactly that size and returns the byte
            // count actually written.
            num = (uint)WideCharToMultiByte(65001U, 0U, *(char**)((byte*)pmibEntry + 20), (int)cchWideChar, lpMultiByteStr, (int)num, null, null);
            *(int*)((byte*)pVarBind + 16) = (int)num;
            *(void**)((byte*)pVarBind + 12) = SnmpUtilMemAlloc(*(uint*)((byte*)pVarBind + 16));
            // Offsets 12, 16 and 20 of the binding hold the octet string's byte pointer, length
            // and dynamic flag; setting the flag to 1 marks the stream as a dynamically allocated
            // buffer.
            if (0 != *(int*)((byte*)pVarBind + 12))
            {
                memcpy(*(void**)((byte*)pVarBind + 12), lpMultiByteStr, *(uint*)((byte*)pVarBind + 16));
                *(int*)((byte*)pVarBind + 20) = 1;
                result = 0u;
            }
            // The temporary UTF-8 buffer is freed whether or not the copy succeeded; only the
            // SnmpUtilMemAlloc copy leaves this method.
            free(lpMultiByteStr);
        }
        return result;
    }

    /// <summary>
    /// Stores the size at offset 24 and a private malloc copy of argSize bytes at offset 20, so the
    /// caller's buffer need not outlive the call.
    /// </summary>
    internal unsafe static void SetOctetStringMibValue(COctetStringMibEntry* pmibEntry, uint argSize, byte* argValue)
    {
        *(int*)((byte*)pmibEntry + 24) = (int)argSize;
        *(void**)((byte*)pmibEntry + 20) = malloc(*(uint*)((byte*)pmibEntry + 24));
        memcpy(*(void**)((byte*)pmibEntry + 20), argValue, *(uint*)((byte*)pmibEntry + 24));
    }

    /// <summary>
    /// Hands out a fresh SnmpUtilMemAlloc copy of the stored bytes and sets the length and dynamic
    /// flag. It returns 0 on success and 5 if the allocation fails.
    /// </summary>
    internal unsafe static uint GetOctetStringMibValue(COctetStringMibEntry* pmibEntry, SnmpVarBind* pVarBind)
    {
        uint result = 5u;
        *(int*)((byte*)pVarBind + 16) = *(int*)((byte*)pmibEntry + 24);
        *(void**)((byte*)pVarBind + 12) = SnmpUtilMemAlloc(*(uint*)((byte*)pVarBind + 16));
        if (0 != *(int*)((byte*)pVarBind + 12))
        {
            memcpy(*(void**)((byte*)pVarBind + 12), *(void**)((byte*)pmibEntry + 20), *(uint*)((byte*)pVarBind + 16));
            *(int*)((byte*)pVarBind + 20) = 1;
            result = 0u;
        }
        return result;
    }

    /// <summary>
    /// Negative HRESULTs are failures and are raised through _com_issue_error; zero and positive
    /// codes such as S_FALSE pass through.
    /// </summary>
    internal static void CheckHResult(int hr)
    {
        if (hr < 0)
        {
            _com_issue_error(hr);
        }
    }

    /// <summary>
    /// Copies the data pointer held in the first slot, then adds a reference to the shared block,
    /// so both wrappers point at one reference-counted block.
    /// </summary>
    [SpecialName]
    internal unsafe static _bstr_t* CopyBstr(_bstr_t* _this, _bstr_t* varSrc)
    {
        *(int*)_this = *(int*)varSrc;
        AddRefBstr(_this);
        return _this;
    }

    /// <summary>
    /// A zero pointer means an empty wrapper with no block to count.
    /// </summary>
    internal unsafe static void AddRefBstr(_bstr_t* _this)
    {
        if (0 != *(int*)_this)
        {
            AddRefBstrData((_bstr_t.Data_t*)(*(int*)_this));
        }
    }

    /// <summary>
    /// The count is the block's third int, at byte offset 8. It is incremented atomically but read
    /// back separately, so the returned value may already include changes made by other threads.
    /// </summary>
    internal unsafe static uint AddRefBstrData(_bstr_t.Data_t* s)
    {
        InterlockedIncrement((int*)s + 2);
        uint result = *((uint*)s + 2);
        return result;
    }

    [SpecialName]
    internal unsafe static _variant_t* CopyVariant(_variant_t* _this, _variant_t* varSrc)
    {
        // VariantInit puts the destination in the empty state first, because VariantCopy clears
        // its destination before copying and would otherwise act on uninitialized memory.
        VariantInit((tagVARIANT*)_this);
        CheckHResult(VariantCopy((tagVARIANT*)_this, (tagVARIANT*)varSrc));
        return _this;
    }

    /// <summary>
    /// Thread body that passes each signal of hSubagentInterProcTrapEvent on to hSubagentTrapEvent.
    /// The wait has no timeout, so the loop rechecks its flag only after a signal arrives.
    /// </summary>
    internal unsafe static void GlobalTrapHandler(void* threadParameter)
    {
        while (bGlobalTrapHandlerLoopFlag)
        {
            WaitForSingleObject(hSubagentInterProcTrapEvent, uint.MaxValue);
            SetEvent(hSubagentTrapEvent);
        }
    }

    /// <summary>
    /// Tags 161 and 160 are the SNMP GetNextRequest and GetRequest PDU types, sent to iw and iv;
    /// 163, SetRequest, gets 17, and any other type keeps 5.
    /// </summary>
    internal unsafe static uint ResolveVarBind(SnmpVarBind* pVarBind, byte bPduType)
    {
        uint result = 5u;
        if (bPduType == 161)
        {
            result = iw(pVarBind);
        }
        else if (bPduType == 160)
        {
            result = iv(pVarBind);
        }
        else if (bPduType == 163)
        {
            result = 17u;
        }
        return result;
    }

    /// <summary>
    /// Clearing the flag ends GlobalTrapHandler's loop once its current wait returns; the
    /// inter-process event handle is closed here.
    /// </summary>
    internal unsafe static void SnmpExtensionClose()
    {
        bGlobalTrapHandlerLoopFlag = false;
        CloseHandle(hSubagentInterProcTrapEvent);
    }

    /// <summary>
    /// GetTickCount gives milliseconds since system start and wraps to 0 after about 49.7 days; the
    /// value is kept in gi.
    /// </summary>
    internal static void StoreTickCount()
    {
        gi = GetTickCount();
    }

    /// <summary>
    /// With useLowestIndex set, the result is 0. Otherwise a non-null lowestNextIndex gives 1,
    /// while a null one advances *columnId by one (3 becomes 4) and gives 0.
    /// </summary>
    internal unsafe static WmiWrapper.LowestOrLowestNext GetLowestOrLowestNext([In][MarshalAs(UnmanagedType.U1)] bool useLowestIndex, uint* columnId, object lowestNextIndex)
    {
        WmiWrapper.LowestOrLowestNext result = (WmiWrapper.LowestOrLowestNext)0;
        if (!useLowestIndex)
        {
            if (lowestNextIndex != null)
            {
                result = (WmiWrapper.LowestOrLowestNext)1;
            }
            else
            {
                ++*(int*)columnId;
            }
        }
        return result;
    }

    /// <summary>
    /// Takes the name from the capture Service record, opens the live Win32 service of that name
    /// and writes its State. Returns 0 on success; on a NotFound ManagementException it deletes the
    /// capture record and returns 129, and other management errors give 5. Other exception types
    /// propagate.
    /// </summary>
    internal unsafe static uint GetServiceState(object service, string* serviceName, string* serviceState)
    {
        ROOT.CIMV2.Win32.Service service2 = null;
        ManagementException ex = null;
        uint result = 0u;
        GaltarixCapture.Service service3 = (GaltarixCapture.Service)service;
        uint result2;
        try
        {
            *serviceName = service3.Name;
            using (ROOT.CIMV2.Win32.Service service4 = new ROOT.CIMV2.Win32.Service(*serviceName))
            {
                service2 = service4;
                *serviceState = service2.State;
            }
        }
        catch (ManagementException ex2)
        {
            ex = ex2;
            if (ex.ErrorCode == ManagementStatus.NotFound)
            {
                service3.Delete();
                result = 129u;
            }
            else
            {
                result = 5u;
            }
        }
        result2 = result;
        return result2;
    }

    /// <summary>
    /// Starts from true and becomes false only on a NotFound ManagementException while opening the
    /// ROOT.CIMV2.Win32.Process instance keyed by the pid's decimal text or reading its
    /// IsCreationDateNull. Other management errors are rethrown.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool IsProcessRunning(uint pid)
    {
        ROOT.CIMV2.Win32.Process process = null;
        ManagementException ex = null;
        bool result = true;
        try
        {
            string instanceKey = pid.ToString();
            using (ROOT.CIMV2.Win32.Process process2 = new ROOT.CIMV2.Win32.Process(instanceKey))
            {
                process = process2;
                // This property read is the only use of the instance, and its value is discarded.
                _ = process.IsCreationDateNull;
            }
        }
        catch (ManagementException ex2)
        {
            ex = ex2;
            if (ex.ErrorCode != ManagementStatus.NotFound)
            {
                throw;
            }
            result = false;
        }
        bool result2 = result;
        return result2;
    }

    /// <summary>
    /// Same handle-in-first-slot scheme as ConstructGcRoot, except that the handle is allocated
    /// already pointing at newContext.
    /// </summary>
    internal unsafe static bm* ConstructContextRoot(bm* _this, object newContext)
    {
        IntPtr intPtr = (IntPtr)GCHandle.Alloc(newContext);
        *(int*)_this = (int)(void*)intPtr;
        return _this;
    }

    /// <summary>
    /// Frees the handle and zeroes the slot, so the old handle value is no longer kept.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static void DestructContextRoot(bm* _this)
    {
        IntPtr intPtr = new IntPtr(*(int*)_this);
        GCHandle gchandle = (GCHandle)intPtr;
        gchandle.Free();
        *(int*)_this = 0;
    }

    /// <summary>
    /// Retargets the existing handle, so the slot keeps its value; returns _this.
    /// </summary>
    [DebuggerStepThrough]
    internal unsafe static bm* AssignContextRoot(bm* _this, object newContext)
    {
        bm* result = default(bm*);
        IntPtr intPtr = new IntPtr(*(int*)_this);
        GCHandle gCHandle = (GCHandle)intPtr;
        gCHandle.Target = newContext;
        result = _this;
        return result;
    }

    /// <summary>
    /// Returns the current target as an object for the caller to cast.
    /// </summary>
    internal unsafe static object GetContextRootValue(bm* _this)
    {
        object target = default(object);
        IntPtr intPtr = new IntPtr(*(int*)_this);
        GCHandle gCHandle = (GCHandle)intPtr;
        target = gCHandle.Target;
        return target;
    }
}
