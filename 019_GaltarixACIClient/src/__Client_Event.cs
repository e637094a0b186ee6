/*
 * Defines the outgoing dispatch interface whose three callbacks, matched by dispatch ID, deliver
 * status, log and license notifications from the COM client, each as a string plus an integer
 * code.
 */
namespace Galtarix.ACIClient
{
using System.Runtime.InteropServices;

[ComImportAttribute()]
[GuidAttribute("D789B359-24F7-4AEA-8746-EA77AF87EBF7")]
[InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
[TypeLibTypeAttribute((short) 4096)]
public interface __Client_Event {
    [DispIdAttribute(1)]
    void Status(
        [InAttribute()] [MarshalAs(UnmanagedType.BStr)] string bstrStatusString, 
        [InAttribute()] int lStatusType);
    
    [DispIdAttribute(2)]
    void LogUpdated(
        [InAttribute()] [MarshalAs(UnmanagedType.BStr)] string bstrLogString, 
        [InAttribute()] int lLogType);
    
    [DispIdAttribute(3)]
    void LicenseStatus(
        [InAttribute()] [MarshalAs(UnmanagedType.BStr)] string bstrStatusType, 
        [InAttribute()] int lStatusValue);
}
}
