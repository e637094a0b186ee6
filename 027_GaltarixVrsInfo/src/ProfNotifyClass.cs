/*
 * Declares a creatable COM coclass that sources profile-notification events through the named
 * event interface and exposes one method taking an integer flag.
 */
namespace Galtarix.VrsInfo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("C1B2DC9B-9C18-4CD5-931E-9AED9FB35D5B"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface((short) 0), ComImport, ComSourceInterfaces("Galtarix.VrsInfo._IProfNotifyEvents\0\0")]
    public class ProfNotifyClass : IProfNotify, ProfNotify, _IProfNotifyEvents_Event
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        public virtual extern void ReportProfileModified(int bReport);
    }
}
