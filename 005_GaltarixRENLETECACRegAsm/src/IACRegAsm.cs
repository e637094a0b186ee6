using System.Runtime.InteropServices;

namespace Galtarix.RENLETEC.ACRegAsm
{
	/// <summary>
	/// Defines methods which allows to Register and UnRegister an assembly
	/// </summary>
	[GuidAttribute("62D3EFA1-4FCD-4101-9354-11DA436F6B64")]
	public interface IACRegAsm
	{
		/// <summary>
		/// This method registers a .NET assembly
		/// </summary>
		/// <param name="strName">Assembly name</param>
		void RegisterAssembly( string strName );

		/// <summary>
		/// This method unregisters a .NET assembly
		/// </summary>
		/// <param name="strAsmName">Assembly name</param>
		void UnRegisterAssembly( string strAsmName );
	}

}
