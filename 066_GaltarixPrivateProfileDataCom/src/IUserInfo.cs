/*
 * Declares a dual COM interface describing one user entry, with object-typed properties that cross
 * COM as VARIANTs.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
	[ComVisible(true)]
	[Guid("708EA70C-2898-47BA-965A-A6F9244DA352")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IUserInfo
	{
		bool IsAdminUser();

		object ProfilePrimaryKey { get; set; }

		object UserID { get; set; }

		object name { get; set; }

		object Description { get; set; }

		/// <summary>
		/// Both get and set are exposed, so any COM client holding this interface can read and
		/// replace the value.
		/// </summary>
		object UserPwd { get; set; }

		object ReadOnly { get; set; }

		bool Linked { get; set; }

		int DomainID { get; set; }

		IDomainInfo Domain { get; set; }

		string SID { get; set; }

		/// <summary>
		/// Connected, LinkType, IsTemp and UniqueID have no setter, so COM clients can only read
		/// them.
		/// </summary>
		bool Connected { get; }

		string LinkType { get; }

		bool IsTemp { get; }

		string UniqueID { get; }
	}
}
