// Stand-in for InstallUtil.exe of the .NET Framework: runs the installers of an assembly (the
// public Installer classes marked [RunInstaller(true)]), giving them the command line's
// /name=value switches as the installation's parameters. Mono's own installutil passes none.
//   InstallUtil [/u | /uninstall] [/LogToConsole=false] [/name[=value] ...] assembly...
// Install runs Install, then Commit; a failure rolls back what was installed. Exit code 1 on failure.
// The installers' saved state is kept, as by InstallUtil, in <assembly>.InstallState beside the
// assembly, and given back to them when they uninstall.
// Mono's Installer runs no child installers, and its ServiceInstaller and ServiceProcessInstaller
// implement nothing: the children run here after their parent, as the framework's Installer runs
// them, each with a saved state of its own. A ServiceInstaller enters its service in the service
// control manager (advapi32, the stand-in of stubs/native), with the account of its sibling
// ServiceProcessInstaller, and removes it (stopped first) on uninstall or rollback.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration.Install;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Serialization.Formatters.Binary;
using System.ServiceProcess;
using System.Threading;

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
                    string[] aSwitches = oSwitches.Concat(new[] { "assemblypath=" + Path.GetFullPath(strAssembly) }).ToArray();
                    oInstaller.Context = new InstallContext(null, aSwitches);
                    foreach (string strSwitch in aSwitches.Where(s => s.Contains("=")))   // Mono's InstallContext gives the values in lower case
                        oInstaller.Context.Parameters[strSwitch.Substring(0, strSwitch.IndexOf('='))] = strSwitch.Substring(strSwitch.IndexOf('=') + 1);
                    IDictionary oState = bUninstall && oStates[oType.FullName] != null ? (IDictionary)oStates[oType.FullName] : new Hashtable();
                    try
                    {
                        if (bUninstall)
                        {
                            Run(oInstaller, oState, "Uninstall");
                        }
                        else
                        {
                            Run(oInstaller, oState, "Install");
                            Run(oInstaller, oState, "Commit");
                        }
                    }
                    catch (Exception e)
                    {
                        Console.Error.WriteLine("{0}: {1}", oType.FullName, e);
                        if (!bUninstall)
                        {
                            try { Run(oInstaller, oState, "Rollback"); }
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

        /// <summary>Runs a step (Install, Commit, Rollback, Uninstall) of an installer, then of its children: in order, or in reverse to undo.</summary>
        private static void Run(Installer oInstaller, IDictionary oState, string strStep)
        {
            if (oInstaller is ServiceInstaller)
                Service((ServiceInstaller)oInstaller, oState, strStep);
            else if (oInstaller is ServiceProcessInstaller) { }   // its account is entered with its sibling's service
            else if (strStep == "Install") oInstaller.Install(oState);
            else if (strStep == "Commit") oInstaller.Commit(oState);
            else if (strStep == "Rollback") oInstaller.Rollback(oState);
            else oInstaller.Uninstall(oState);
            IDictionary[] aStates = (IDictionary[])oState["_reserved_nestedSavedStates"] ?? new IDictionary[oInstaller.Installers.Count];
            oState["_reserved_nestedSavedStates"] = aStates;
            bool bUndo = strStep == "Rollback" || strStep == "Uninstall";
            for (int n = 0; n < aStates.Length; n++)
            {
                int i = bUndo ? aStates.Length - 1 - n : n;
                oInstaller.Installers[i].Context = oInstaller.Context;
                Run(oInstaller.Installers[i], aStates[i] = aStates[i] ?? new Hashtable(), strStep);
            }
        }

        [StructLayout(LayoutKind.Sequential)]
        private struct SERVICE_DESCRIPTION
        {
            public string lpDescription;
        }

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern IntPtr OpenSCManager(string lpMachineName, string lpDatabaseName, int dwDesiredAccess);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern IntPtr CreateService(IntPtr hSCManager, string lpServiceName, string lpDisplayName, int dwDesiredAccess, int dwServiceType,
            int dwStartType, int dwErrorControl, string lpBinaryPathName, string lpLoadOrderGroup, IntPtr lpdwTagId, string lpDependencies, string lpServiceStartName, string lpPassword);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern IntPtr OpenService(IntPtr hSCManager, string lpServiceName, int dwDesiredAccess);

        [DllImport("advapi32.dll", EntryPoint = "ChangeServiceConfig2W", SetLastError = true)]
        private static extern bool ChangeServiceConfig2(IntPtr hService, int dwInfoLevel, ref SERVICE_DESCRIPTION lpInfo);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool ControlService(IntPtr hService, int dwControl, int[] lpServiceStatus);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool QueryServiceStatus(IntPtr hService, int[] lpServiceStatus);

        [DllImport("advapi32.dll", SetLastError = true)]
        private static extern bool DeleteService(IntPtr hService);

        [DllImport("advapi32.dll")]
        private static extern bool CloseServiceHandle(IntPtr hSCObject);

        private const int SC_MANAGER_ALL_ACCESS = 0xF003F, SERVICE_ALL_ACCESS = 0xF01FF, SERVICE_WIN32_OWN_PROCESS = 0x10, SERVICE_ERROR_NORMAL = 1;
        private const int SERVICE_CONFIG_DESCRIPTION = 1, SERVICE_CONTROL_STOP = 1, SERVICE_STOPPED = 1;

        /// <summary>A ServiceInstaller's step: Install enters the service, Rollback removes what Install entered, Uninstall removes it.</summary>
        private static void Service(ServiceInstaller oInstaller, IDictionary oState, string strStep)
        {
            if (strStep == "Commit" || strStep == "Rollback" && oState["entered"] == null)
                return;
            IntPtr hManager = OpenSCManager(null, null, SC_MANAGER_ALL_ACCESS), hService;
            try
            {
                if (strStep == "Install")
                {
                    ServiceProcessInstaller oProcess = oInstaller.Parent.Installers.OfType<ServiceProcessInstaller>().FirstOrDefault();
                    ServiceAccount eAccount = oProcess != null ? oProcess.Account : ServiceAccount.LocalSystem;
                    string strAccount = eAccount == ServiceAccount.User ? oProcess.Username : eAccount == ServiceAccount.LocalSystem ? null : @"NT AUTHORITY\" + eAccount;
                    hService = CreateService(hManager, oInstaller.ServiceName, oInstaller.DisplayName, SERVICE_ALL_ACCESS, SERVICE_WIN32_OWN_PROCESS, (int)oInstaller.StartType,
                        SERVICE_ERROR_NORMAL, oInstaller.Context.Parameters["assemblypath"], null, IntPtr.Zero, null, strAccount, eAccount == ServiceAccount.User ? oProcess.Password : null);
                    if (hService == IntPtr.Zero)
                        throw new Win32Exception();
                    oState["entered"] = true;
                    SERVICE_DESCRIPTION oDescription = new SERVICE_DESCRIPTION { lpDescription = oInstaller.Description };
                    if (!string.IsNullOrEmpty(oDescription.lpDescription))
                        ChangeServiceConfig2(hService, SERVICE_CONFIG_DESCRIPTION, ref oDescription);
                    Console.WriteLine("Service {0} entered.", oInstaller.ServiceName);
                }
                else
                {
                    if ((hService = OpenService(hManager, oInstaller.ServiceName, SERVICE_ALL_ACCESS)) == IntPtr.Zero)
                        throw new Win32Exception();
                    int[] aStatus = new int[7];
                    if (ControlService(hService, SERVICE_CONTROL_STOP, aStatus))
                        for (DateTime dtmEnd = DateTime.Now.AddSeconds(30); QueryServiceStatus(hService, aStatus) && aStatus[1] != SERVICE_STOPPED && DateTime.Now < dtmEnd; )
                            Thread.Sleep(250);
                    if (!DeleteService(hService))
                        throw new Win32Exception();
                    Console.WriteLine("Service {0} removed.", oInstaller.ServiceName);
                }
                CloseServiceHandle(hService);
            }
            finally
            {
                CloseServiceHandle(hManager);
            }
        }
    }
}
