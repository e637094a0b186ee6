/*
 * Declares the client's COM dispatch interface by its GUID; no members are exposed to managed
 * code.
 */
namespace Galtarix.ACIClient
{
using System.Runtime.InteropServices;

[ComImportAttribute()]
[GuidAttribute("D511BFC6-7366-411E-9406-16360F2C229C")]
[InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
[TypeLibTypeAttribute((short) 4240)]
public interface __Client {}
}
