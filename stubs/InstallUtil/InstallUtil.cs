// Stand-in for InstallUtil.exe of the .NET Framework: runs the installers of an assembly (the
// public Installer classes marked [RunInstaller(true)]), giving them the command line's
// /name=value switches as the installation's parameters. Mono's own installutil passes none.
//   InstallUtil [/u | /uninstall] [/LogToConsole=false] [/name[=value] ...] assembly...
// Install runs Install, then Commit; a failure rolls back what was installed. Exit code 1 on failure.
// The installers' saved state is kept, as by InstallUtil, in <assembly>.InstallState beside the
// assembly, and given back to them when they uninstall.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration.Install;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;

namespace Galtarix.InstallUtil
{
    static class Program
    {
        static int Main(string[] args)
        {
            bool bUninstall = false;
            // As on Windows, the installers' messages go to the console unless /LogToConsole=false.
            List<string> oSwitches = new List<string> { "LogToConsole=true" }, oAssemblies = new List<string>();
            foreach (string strArg in args)
            {
                if (File.Exists(strArg) || !strArg.StartsWith("/") && !strArg.StartsWith("-")) // a path here may start with '/'
                    oAssemblies.Add(strArg);
                else if (string.Equals(strArg.Substring(1), "u", StringComparison.OrdinalIgnoreCase) || string.Equals(strArg.Substring(1), "uninstall", StringComparison.OrdinalIgnoreCase))
                    bUninstall = true;
                else
                    oSwitches.Add(strArg.Substring(1)); // Mono's InstallContext takes the switches without their '/'
            }

            foreach (string strAssembly in oAssemblies)
            {
                string strStateFile = Path.ChangeExtension(Path.GetFullPath(strAssembly), ".InstallState");
                Hashtable oStates = new Hashtable();
                if (File.Exists(strStateFile))
                    using (Stream oFile = File.OpenRead(strStateFile))
                        oStates = (Hashtable)new BinaryFormatter().Deserialize(oFile);
                foreach (Type oType in Assembly.LoadFrom(Path.GetFullPath(strAssembly)).GetExportedTypes())
                {
                    RunInstallerAttribute oRun = (RunInstallerAttribute)Attribute.GetCustomAttribute(oType, typeof(RunInstallerAttribute));
                    if (oRun == null || !oRun.RunInstaller || !typeof(Installer).IsAssignableFrom(oType))
                        continue;
                    Installer oInstaller = (Installer)Activator.CreateInstance(oType);
                    oInstaller.Context = new InstallContext(null, oSwitches.ToArray());
                    IDictionary oState = bUninstall && oStates[oType.FullName] != null ? (IDictionary)oStates[oType.FullName] : new Hashtable();
                    try
                    {
                        if (bUninstall)
                        {
                            oInstaller.Uninstall(oState);
                        }
                        else
                        {
                            oInstaller.Install(oState);
                            oInstaller.Commit(oState);
                        }
                    }
                    catch (Exception e)
                    {
                        Console.Error.WriteLine("{0}: {1}", oType.FullName, e);
                        if (!bUninstall)
                        {
                            try { oInstaller.Rollback(oState); }
                            catch (Exception eRollback) { Console.Error.WriteLine("Rollback: {0}", eRollback.Message); }
                        }
                        return 1;
                    }
                    Console.WriteLine("{0}: {1}", oType.FullName, bUninstall ? "uninstalled" : "installed");
                    oStates[oType.FullName] = bUninstall ? null : oState;
                }
                using (Stream oFile = File.Create(strStateFile))
                    new BinaryFormatter().Serialize(oFile, oStates);
            }
            return 0;
        }
    }
}
