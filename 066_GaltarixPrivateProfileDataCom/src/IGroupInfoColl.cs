/*
 * Declares a dual COM interface for a group collection with count, indexed lookup, add and remove.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
	[ComVisible(true)]
	[Guid("56A666E9-2C93-468C-BEA8-8DA36268D5D3")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IGroupInfoColl
	{
		short Count { get; }

		/// <summary>
		/// The object index crosses COM as a VARIANT, while Remove takes only a short.
		/// </summary>
		object this[object Index] { get; }

		object Add(int lKey, string sName, string sDesc, bool bRdOnly, bool bLinked, int lDomainID, string strSID);

		object Remove(short Index);
	}
}
