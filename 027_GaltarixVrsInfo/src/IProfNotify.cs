/*
 * Declares a dual COM interface with one callback, ReportProfileModified, reached through dispatch
 * ID 1 or its vtable slot.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
namespace Galtarix.VrsInfo
{
	[ComImport]
	[Guid("F8436563-F85A-4FF7-84C8-896DBDBAB773")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface IProfNotify
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void ReportProfileModified(int bReport);
	}
}
