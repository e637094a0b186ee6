/*
 * Declares a dual COM interface for a collection of domain entries, so COM clients can call it
 * through the vtable or late-bound through IDispatch.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
	/// <summary>
	/// The Guid fixes this interface's COM identity, so changing it or reordering members breaks
	/// clients already compiled against it.
	/// </summary>
	[ComVisible(true)]
	[Guid("45116278-7317-4B7E-9E8C-CD08CFAB3F4D")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IDomainInfoColl
	{
		short Count { get; }

		object this[object varIndex] { get; }

		/// <summary>
		/// Passing by ref marshals a pointer, so the caller sees any replacement object the
		/// implementation assigns.
		/// </summary>
		object AddDomainRow(ref Galtarix.BCDBCom.DomainRow oDomainRow);

		object AddNetDomain(ref Galtarix.PlatSDK.INetDomain oNetDomain);

		void AddDomainInfo(IDomainInfo oDomainInfo);

		void Remove(object varIndex);
	}
}
