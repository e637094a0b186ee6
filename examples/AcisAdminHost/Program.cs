// The administration host's part for the ACIS administration dialogs (001): it creates the class
// of ProgId ACIAdm.ACISAdminCom (no COM here: the class of the program folder's assembly that
// carries that ProgId), calls one of its Show methods, modal, and prints what it returned.
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using Galtarix.Acis.Admin;

namespace Galtarix.AcisAdmin.Host
{
    static class Program
    {
        private const string cm_strUsage = "Galtarix.AcisAdmin.Host sites|profiles|rsa|batchstatus|centralprofile|centralsites";

        [STAThread]
        static int Main(string[] args)
        {
            IACISAdminCom oAdmin = (IACISAdminCom)Activator.CreateInstance(FindProgId("ACIAdm.ACISAdminCom"));
            int nResult;
            switch (args.Length == 1 ? args[0] : "")
            {
                case "sites": nResult = oAdmin.ShowSiteManagerDialog(true); break;
                case "profiles": nResult = oAdmin.ShowProfilePropertiesDialog(true); break;
                case "rsa": nResult = oAdmin.ShowRSARemoteDialog(true); break;
                case "batchstatus": nResult = oAdmin.ShowBatchStatusSettingDialog(true); break;
                case "centralprofile": nResult = oAdmin.ShowCentralSiteProfileDialog(true); break;
                case "centralsites": nResult = oAdmin.ShowCentralSiteManagerDialog(); break;
                default:
                    Console.Error.WriteLine(cm_strUsage);
                    return 2;
            }
            Console.WriteLine(nResult);
            return 0;
        }

        private static Type FindProgId(string strProgId)
        {
            string strFolder = Path.GetDirectoryName(typeof(Program).Assembly.Location);
            foreach (Type oType in Assembly.LoadFrom(Path.Combine(strFolder, "Galtarix.Acis.Admin.dll")).GetExportedTypes())
            {
                ProgIdAttribute oProgId = (ProgIdAttribute)Attribute.GetCustomAttribute(oType, typeof(ProgIdAttribute));
                if (oProgId != null && oProgId.Value == strProgId)
                    return oType;
            }
            throw new TypeLoadException("No class has the ProgId " + strProgId);
        }
    }
}
