/*
 * C# turns new ATLCoVrsInfo() and each other interface here into creating the class its CoClass
 * attribute names, typed as the interface, whose base interface gives the members.
 */
using System.Runtime.InteropServices;

namespace Galtarix.VrsInfo
{
    // The coclass interfaces of the VRSInfo type library: each makes its class.

    [ComImport, Guid("645BF6D1-5E3F-4CCA-AFE1-C2A55DC72F57"), CoClass(typeof(ATLCoVrsInfoClass))]
    public interface ATLCoVrsInfo : IVRSInfo
    {
    }

    [ComImport, Guid("1642D7CA-A919-4B7D-8DBD-666FA1894C1D"), CoClass(typeof(VRSInfoClass))]
    public interface VRSInfo : IVRSInfoEx
    {
    }

    [ComImport, Guid("A8044DDD-1C4E-4D0B-A83B-D2D87F9E567D"), CoClass(typeof(VRSInfoTPClass))]
    public interface VRSInfoTP : IVRSInfoTP
    {
    }

    [ComImport, Guid("1FA58658-AF06-4B15-BF7D-D884D10C78F5"), CoClass(typeof(VRSInfoOTClass))]
    public interface VRSInfoOT : IVRSInfoOT
    {
    }

    [ComImport, Guid("0863ED6C-32DE-4359-A64C-71894C3C0B3C"), CoClass(typeof(VRSInfoPKClass))]
    public interface VRSInfoPK : IVRSInfoPK
    {
    }

    /// <summary>
    /// ProfNotify also derives from _IProfNotifyEvents_Event, so one object created with new
    /// ProfNotify() gives both the IProfNotify methods and the ProfileModified event.
    /// </summary>
    [ComImport, Guid("F8436563-F85A-4FF7-84C8-896DBDBAB773"), CoClass(typeof(ProfNotifyClass))]
    public interface ProfNotify : IProfNotify, _IProfNotifyEvents_Event
    {
    }

    /// <summary>The profile notifier's event as a .NET event.</summary>
    [ComEventInterface(typeof(_IProfNotifyEvents), typeof(_IProfNotifyEvents_EventProvider)), ComVisible(false)]
    public interface _IProfNotifyEvents_Event
    {
        /// <summary>
        /// Adding or removing a handler goes through _IProfNotifyEvents_EventProvider, the provider
        /// named in the ComEventInterface attribute above.
        /// </summary>
        event _IProfNotifyEvents_ProfileModifiedEventHandler ProfileModified;
    }
}
