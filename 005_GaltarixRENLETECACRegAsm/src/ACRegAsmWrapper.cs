using System;

using System.Runtime.InteropServices;

using System.Reflection;              //For reflection purposes

namespace Galtarix.RENLETEC.ACRegAsm
{
	/// <summary>
	/// COM clients create this class through the ProgId and GUID, so changing either breaks
	/// existing registrations. ClassInterfaceType.None exposes only IACRegAsm.
	/// </summary>
	[ProgId("ACRegAsm.ACRegAsmWrapper"), GuidAttribute("3261344B-90FB-4a5d-8309-1385E8712522")]
	[ClassInterface(ClassInterfaceType.None)]
	public class ACRegAsmWrapper : IACRegAsm
	{
		public ACRegAsmWrapper()
		{
		}

		/// <summary>
		/// This method is to register an assembly
		/// </summary>
		/// <param name="strAsmName">String assembly name with its path</param>
		public void RegisterAssembly( string strAsmName )
		{
			try
			{

					// LoadFrom uses the full file path, so strAsmName must be a path, not a
					// display name. SetCodeBase records that path so COM can locate an assembly
					// outside the GAC.
					RegistrationServices RS = new RegistrationServices();
					// Load the assembly
					Assembly oAsm = System.Reflection.Assembly.LoadFrom(strAsmName);
					//Register it
					RS.RegisterAssembly(oAsm, AssemblyRegistrationFlags.SetCodeBase);
				
			}
			catch (System.Exception ex)
			{
				// Rethrowing this way resets the stack trace seen by callers.
				throw ex;
			}
		}

		/// <summary>
		/// This method is to Unregister an assembly
		/// </summary>
		/// <param name="strAsmName">String assembly name with its path</param>
		public void UnRegisterAssembly( string strAsmName )
		{
			try
			{

					RegistrationServices RS = new RegistrationServices();
					// Load the assembly
					Assembly oAsm = System.Reflection.Assembly.LoadFrom(strAsmName);
					//Unregister it
					RS.UnregisterAssembly(oAsm);
				
			}
			catch (System.Exception ex)
			{
				throw ex;
			}
		}

	}
}
