/*
 * Declares a dual COM interface for a user collection with count, indexed lookup, add and remove.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
	[ComVisible(true)]
	[Guid("5D397F18-5E2E-4E57-A3F1-057BC6B30D59")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IUserInfoColl
	{
		short Count { get; }

		/// <summary>
		/// The object index crosses COM as a VARIANT, while Remove takes a short.
		/// </summary>
		object this[object Index] { get; }

		object Add(int lKey, string strUserID, string sName, string sDesc, string Pwd, bool bRdOnly, bool bLinked, int lDomainID, string strSID);

		object Remove(short Index);
	}
}
