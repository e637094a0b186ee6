using Galtarix.RENLETEC.Configuration;
using System;
using System.EnterpriseServices.Internal;
//-------------------------------------------------------------------------------------
// ACRegAsmUtil.cs
//
// Description:  This class allows ACRegAsm to be used from the command line to
// register a managed assembly for interop.
//-------------------------------------------------------------------------------------

namespace Galtarix.RENLETEC.ACRegAsm
{
	internal class ACRegAsmUtil
	{
		const string cm_UnregOpt = "/unregister";
        const string cm_GacutilOpt = "/gacutil";
        const string cm_SuppressErrorOpt = "/SuppressError";
		const string cm_ErrorKeyValueName = "Status";

        /// <summary>
        /// The main entry point for the application. Usage: ACRegAsm AssemblyPath [/Unregister]
        /// Usage: ACRegAsm AssemblyPath [/Unregister] [/Gacutil]  /Gacutil is the option to
        /// instruct ACRegAsm to install in Gac or not
        /// Usage: ACRegAsm AssemblyPath [/Unregister] [/Gacutil] [/SuppressError]  /SuppressError is the option to
        /// avoid writing to a registry entry to report the error
        /// </summary>
        [STAThread]
		static void Main(string[] args)
		{
			// Any argument count is accepted: the first is always the assembly path, and only the
			// options after it are checked.
			if (args.Length == 0)
				UsageError();
			
			//Handle the parameters 
			string assemblyPath = args[0];
			bool register = true;

            bool gac = false;

            bool suppressErrorReporting = false;
			for (int i=1; i < args.Length; ++i)
			{
				// Options match case-insensitively and may repeat; a repeated option has the same
				// effect as a single one.
				if (string.Compare(args[i], cm_UnregOpt, StringComparison.OrdinalIgnoreCase) == 0)
					register = false;
                else if (string.Compare(args[i], cm_GacutilOpt, StringComparison.OrdinalIgnoreCase) == 0)
                    gac = true;
                else if (string.Compare(args[i], cm_SuppressErrorOpt, StringComparison.OrdinalIgnoreCase) == 0)
                    suppressErrorReporting = true;
                else
					UsageError();
			}
			
			//Interop DLL registering
			try 
			{
				ACRegAsmWrapper oRegAsm = new ACRegAsmWrapper();
                Publish oPublish = new Publish();


                // /gacutil switches between GAC install or removal and COM registration; the two
                // are never done together.
                if (register)
                {
                    if (gac)
                        oPublish.GacInstall(assemblyPath);
                    else
                        oRegAsm.RegisterAssembly(assemblyPath);
                }
                else
                {
                    if (gac)
                        oPublish.GacRemove(assemblyPath);
                    else 
                        oRegAsm.UnRegisterAssembly(assemblyPath);
                }
            }
            catch (Exception ex)
            {
                // When /SuppressError is given, any failure is swallowed silently and the process
                // still exits normally, so the caller sees no error at all.
                if (!suppressErrorReporting)
                    ReportError(ex.Message);
            }
		}
		
		private static void UsageError()
		{
			// The usage text leaves out /SuppressError, and it is written to the registry even if
			// /SuppressError was passed.
			ReportError("Usage: ACRegAsm AssemblyPath [/unregister] [/gacutil]");
			// Exit(1) ends the process here, so Main never reaches args[0] with an empty array,
			// and an unknown option never starts any registration work.
			System.Environment.Exit(1);
		}
		
		private static void ReportError(string strErr)
		{
			string subkey = @"Installation\RegAsm";
			AscentInfo.SetSubKeyValue(subkey, cm_ErrorKeyValueName, strErr);
		}
	}    
}
