using System.Runtime.InteropServices;

namespace Galtarix.ACIS.ACISInterface
{
	/// <summary>
	/// An ACIS client: the object a remote site holds for the central site's ACI service. It
	/// answers the IACIClientV5 ... IACIClientV9SP2FP3 interfaces it implements.
	/// </summary>
	[ComVisible(false)]
	public interface IACIClient
	{
	}
}
