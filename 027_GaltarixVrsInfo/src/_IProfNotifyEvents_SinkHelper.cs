/*
 * Receives ProfileModified event callbacks as a COM sink and forwards each one to an optional
 * delegate; a new helper starts with no delegate and a cookie of 0.
 */
#pragma warning disable CS1591
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
namespace Galtarix.VrsInfo
{
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class _IProfNotifyEvents_SinkHelper : _IProfNotifyEvents
	{
		public _IProfNotifyEvents_ProfileModifiedEventHandler m_ProfileModifiedDelegate;
		public int m_dwCookie;
		public void ProfileModified(ref sbyte a)
		{
			if (this.m_ProfileModifiedDelegate != null)
			{
				// a is passed by ref, so a value the handler writes back returns to
				// ProfileModified's caller.
				this.m_ProfileModifiedDelegate(ref a);
				return;
			}
		}
		internal _IProfNotifyEvents_SinkHelper()
		{
			this.m_dwCookie = 0;
			this.m_ProfileModifiedDelegate = null;
		}
	}
}
#pragma warning restore CS1591
