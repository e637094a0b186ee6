// Stands in, for ACRegAsm (005 and 040, whose project compiles this file), for the two framework
// classes that Mono does not implement (each call throws NotImplementedException). There is no COM
// here: RegistrationServices writes in the machine registry what registration with a code base
// writes for each public COM-visible class of an assembly, and removes it again; Publish hands
// installing into and removing from the global assembly cache on to Mono's gacutil.
using System;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;
using Microsoft.Win32;

namespace Galtarix.RENLETEC.ACRegAsm
{
    internal class RegistrationServices
    {
        public bool RegisterAssembly(Assembly oAssembly, AssemblyRegistrationFlags eFlags)
        {
            Type[] aTypes = ComClasses(oAssembly);
            foreach (Type oType in aTypes)
            {
                string strClsid = Clsid(oType), strProgId = ProgId(oType);
                using (RegistryKey oKey = Registry.ClassesRoot.CreateSubKey(strProgId))
                {
                    oKey.SetValue("", oType.FullName);
                    using (RegistryKey oClsid = oKey.CreateSubKey("CLSID"))
                        oClsid.SetValue("", strClsid);
                }
                using (RegistryKey oKey = Registry.ClassesRoot.CreateSubKey(@"CLSID\" + strClsid))
                {
                    oKey.SetValue("", oType.FullName);
                    using (RegistryKey oProgId = oKey.CreateSubKey("ProgId"))
                        oProgId.SetValue("", strProgId);
                    using (RegistryKey oServer = oKey.CreateSubKey("InprocServer32"))
                    {
                        oServer.SetValue("", "mscoree.dll");
                        oServer.SetValue("ThreadingModel", "Both");
                        oServer.SetValue("Class", oType.FullName);
                        oServer.SetValue("Assembly", oAssembly.FullName);
                        oServer.SetValue("RuntimeVersion", oAssembly.ImageRuntimeVersion);
                        if ((eFlags & AssemblyRegistrationFlags.SetCodeBase) != 0)
                            oServer.SetValue("CodeBase", oAssembly.CodeBase);
                    }
                }
            }
            return aTypes.Length > 0;
        }

        public bool UnregisterAssembly(Assembly oAssembly)
        {
            Type[] aTypes = ComClasses(oAssembly);
            foreach (Type oType in aTypes)
            {
                Registry.ClassesRoot.DeleteSubKeyTree(ProgId(oType), false);
                Registry.ClassesRoot.DeleteSubKeyTree(@"CLSID\" + Clsid(oType), false);
            }
            return aTypes.Length > 0;
        }

        /// <summary>The classes that COM can create: public, concrete, with a public parameterless constructor, and COM-visible (by default, or as the assembly says).</summary>
        private static Type[] ComClasses(Assembly oAssembly)
        {
            ComVisibleAttribute oDefault = (ComVisibleAttribute)Attribute.GetCustomAttribute(oAssembly, typeof(ComVisibleAttribute));
            return oAssembly.GetExportedTypes().Where(t => t.IsClass && !t.IsAbstract && !t.IsGenericTypeDefinition && !t.IsImport &&
                t.GetConstructor(Type.EmptyTypes) != null &&
                ((ComVisibleAttribute)Attribute.GetCustomAttribute(t, typeof(ComVisibleAttribute)) ?? oDefault ?? new ComVisibleAttribute(true)).Value).ToArray();
        }

        private static string ProgId(Type oType)
        {
            ProgIdAttribute oProgId = (ProgIdAttribute)Attribute.GetCustomAttribute(oType, typeof(ProgIdAttribute));
            return oProgId != null ? oProgId.Value : oType.FullName;
        }

        /// <summary>The class's GUID; a class without one gets a GUID made from its name and assembly, the same on every registration.</summary>
        private static string Clsid(Type oType)
        {
            GuidAttribute oGuid = (GuidAttribute)Attribute.GetCustomAttribute(oType, typeof(GuidAttribute));
            Guid oClsid = oGuid != null ? new Guid(oGuid.Value) : new Guid(MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(oType.AssemblyQualifiedName)));
            return oClsid.ToString("B").ToUpperInvariant();
        }
    }

    internal class Publish
    {
        public void GacInstall(string strAssemblyPath)
        {
            Gacutil("-i", strAssemblyPath);
        }

        public void GacRemove(string strAssemblyPath)
        {
            Gacutil("-u", AssemblyName.GetAssemblyName(strAssemblyPath).FullName);
        }

        /// <summary>Runs gacutil; when it fails, its message is the exception's.</summary>
        private static void Gacutil(string strAction, string strAssembly)
        {
            ProcessStartInfo oStart = new ProcessStartInfo("gacutil") { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            oStart.Arguments = strAction + " \"" + strAssembly + "\"";
            using (Process oProcess = Process.Start(oStart))
            {
                string strOutput = oProcess.StandardOutput.ReadToEnd() + oProcess.StandardError.ReadToEnd();
                oProcess.WaitForExit();
                if (oProcess.ExitCode != 0)
                    throw new InvalidOperationException(strOutput.Trim());
            }
        }
    }
}
