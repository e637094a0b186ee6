using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Galtarix.AscentCapture.ImportExportCom;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.ImportExport.Host
{
    /// <summary>
    /// Exports and imports batch classes through 057's facade as the Administration module does: it
    /// opens the system database, hands it to the facade and runs the transfer in the facade's
    /// progress dialog, which waits for OK when the job is done.
    /// </summary>
    internal static class Program
    {
        private const string Usage = @"Galtarix.ImportExport.Host export <folder> [<cab file>|-] [<batch class>...]
Galtarix.ImportExport.Host import <folder>|<cab file> [new|duplicate|update]";

        [STAThread]
        private static int Main(string[] args)
        {
            if (args.Length < 2 || (args[0] != "export" && args[0] != "import"))
            {
                Console.Error.WriteLine(Usage);
                return 1;
            }
            KdoDatabase oDatabase = new KdoDatabase();
            oDatabase.Open();
            Work oWork = new Work();
            try
            {
                oWork.SetDatabase(oDatabase);
                oWork.ImportExportBatchClassData = true;
                if (args[0] == "export")
                    Export(oWork, oDatabase, args);
                else
                    Import(oWork, args);
                return 0;
            }
            finally
            {
                oWork.Dispose();
                oDatabase.Close();
            }
        }

        /// <summary>Exports the batch classes named (all when none) to the folder, packed into the cab file when one is named.</summary>
        private static void Export(Work oWork, KdoDatabase oDatabase, string[] args)
        {
            Directory.CreateDirectory(args[1]);
            oWork.SourceDirectory = AscentInfo.ServerPath;
            oWork.DestinationDirectory = args[1];
            oWork.ClearDestinationDirectory();
            oWork.CreateDestinationDirectory();
            oWork.TransferType = TransferDirection.ExportToXml;
            List<string> oNames = new List<string>(args.Skip(3));
            if (oNames.Count == 0)
                for (KdoRecordset oRs = oDatabase.OpenRecordset("SELECT Name FROM BatchDef ORDER BY BatchDefID"); !oRs.EOF; oRs.MoveNext())
                    oNames.Add(oRs.get_FieldValueString("Name"));
            foreach (string strName in oNames)
                oWork.Add(strName);
            oWork.Title = "Export of " + oWork.Count + " batch class(es)";
            oWork.Transfer(args.Length > 2 && args[2] != "-" ? Path.GetFullPath(args[2]) : "");
            foreach (string strFile in Directory.GetFiles(oWork.DestinationDirectory, "*", SearchOption.AllDirectories))
                Console.WriteLine(strFile);
        }

        /// <summary>Imports every batch class of an export folder, or of a cab file unpacked into a new folder.</summary>
        private static void Import(Work oWork, string[] args)
        {
            if (File.Exists(args[1]))
            {
                string strFolder = Path.Combine(Path.GetTempPath(), "ImportExport-" + Guid.NewGuid().ToString("N"));
                Directory.CreateDirectory(strFolder);
                oWork.SourceDirectory = strFolder;
                oWork.Title = "Unpacking " + Path.GetFileName(args[1]);
                oWork.Unpack(Path.GetFullPath(args[1]));
            }
            else
            {
                oWork.SourceDirectory = args[1];
                oWork.TransferType = TransferDirection.ImportFromXML;
            }
            oWork.DestinationDirectory = AscentInfo.ServerPath;
            oWork.TransferMode = args.Length < 3 || args[2] == "new" ? TransferMode.CreateNewIfNotExist
                : args[2] == "duplicate" ? TransferMode.DuplicateIfExist : TransferMode.UpdateIfExist;
            oWork.PopFromSrc();
            oWork.Title = "Import of " + oWork.Count + " batch class(es)";
            oWork.Transfer("");
            foreach (string strName in oWork.OldNameCollection)
                Console.WriteLine("{0} -> {1}", strName, oWork.GetNewBatchDefIDFromOldName(strName));
        }
    }
}
