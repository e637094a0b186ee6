using System;
using System.IO;
using System.Linq;
using Galtarix.ACIS.ACISInterface;
using Galtarix.ACIS.AciInstallHelper;
using Galtarix.RENLETEC.Configuration;
using Microsoft.Win32;

namespace Galtarix.AciInstall.Example
{
    /// <summary>
    /// Does the internet server installer's part for the ACIS install helper (002) on a central site:
    /// keeps the installer's settings (InstallPath, the folder whose bin\web\bin holds forward.dll: the
    /// one above the programs; ACPath, the server path), then makes the helper's calls against the
    /// running ACI service and prints what each returns. A failed write is rolled back.
    /// </summary>
    internal static class Program
    {
        private static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("Galtarix.AciInstall.Example <host:port> <table> [<column>=<value> ...] [/rollback]");
                return 1;
            }
            string strServer = AscentInfo.ServerPath;
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(@"Software\Galtarix Image Products\Ascent Capture Internet Server"))
            {
                oKey.SetValue("InstallPath", Path.GetDirectoryName(Path.GetDirectoryName(typeof(Program).Assembly.Location)));
                oKey.SetValue("ACPath", strServer);
            }
            Console.Write("GetACISWriteCheckResult: " + new AciServerCheckHelper().GetACISWriteCheckResult(args[0]));
            AciInstallHelper oHelper = new AciInstallHelper();
            Console.WriteLine("GetACIServiceCount: " + oHelper.GetACIServiceCount(strServer));
            Console.WriteLine("VerifyExecuteRights: " + oHelper.VerifyExecuteRights());
            oHelper.InitAciService();
            Console.WriteLine("TableRecordCount: " + oHelper.TableRecordCount(args[1]));
            oHelper.BeginTransaction();
            try
            {
                ACIProperties oRow = new ACIProperties();
                foreach (string strColumn in args.Skip(2).Where(a => a.Contains('=')))
                    oRow.AddString(strColumn.Substring(0, strColumn.IndexOf('=')), strColumn.Substring(strColumn.IndexOf('=') + 1));
                ACIProperties oData = new ACIProperties();
                oData.AddAciProperties("1", oRow);
                oHelper.WriteAciData(args[1], oData);
                Console.WriteLine("WriteAciData, then TableRecordCount: " + oHelper.TableRecordCount(args[1]));
                if (args.Contains("/rollback"))
                    oHelper.RollBackTransaction();
                else
                    oHelper.CommitTransaction();
            }
            catch (Exception e)
            {
                Console.WriteLine("Failed: " + e.Message);
                oHelper.RollBackTransaction();
            }
            Console.WriteLine("TableRecordCount: " + oHelper.TableRecordCount(args[1]));
            Console.WriteLine("CheckACIServiceForErrors: " + string.Join(" | ", oHelper.CheckACIServiceForErrors(strServer)));
            Console.WriteLine("CheckACIServiceForWarnings: " + string.Join(" | ", oHelper.CheckACIServiceForWarnings(strServer)));
            return 0;
        }
    }
}
