/*
 * Declares a dual COM interface describing one group entry; the object-typed properties cross COM
 * as VARIANTs, so their real value types rest with the implementation.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
	[ComVisible(true)]
	[Guid("3380A635-EF72-4024-AE97-1B82E69D3CBA")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IGroupInfo
	{
		bool IsEveryOneGroup();

		bool IsNoneGroup();

		object ProfilePrimaryKey { get; set; }

		object name { get; set; }

		object Description { get; set; }

		object ReadOnly { get; set; }

		bool Linked { get; set; }

		int DomainID { get; set; }

		IDomainInfo Domain { get; set; }

		string SID { get; set; }

		/// <summary>
		/// Connected, LinkType and UniqueID have no setter, so COM clients can only read them.
		/// </summary>
		bool Connected { get; }

		string LinkType { get; }

		string UniqueID { get; }
	}
}
