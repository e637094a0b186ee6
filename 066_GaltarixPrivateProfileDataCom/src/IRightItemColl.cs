/*
 * Declares a dual COM interface for a right item collection. Items are fetched through an Item
 * method, not an indexer.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
	[ComVisible(true)]
	[Guid("F5649634-859D-4712-A699-42CF036B6B5C")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IRightItemColl
	{
		short Count { get; }

		object Item(short Index);

		object Remove(short Index);
	}
}
