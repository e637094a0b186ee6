/*
 * Dispatches one command-line job, chosen by the first argument, to a static helper that creates
 * the data-layer objects it needs, runs them and prints the result. The sql, subst and autofolder
 * jobs share two openers: OpenSystem for the system database, and OpenBatch for one batch, which
 * creates the batch if it cannot be opened. Main turns every exception from a job into one error
 * line and exit code 1, so a missing argument or an unparsable number ends the run like a failing
 * call.
 */
using System;
using System.Threading;
using Galtarix.ACIS.IDTranslation;
using Galtarix.AscentCapture.AdminDataSubstitutionCom;
using Galtarix.AscentCapture.CaptureDataObjectsCom;
using Galtarix.AscentCapture.FolderUtility;
using Galtarix.ConvertEngine;
using Galtarix.DorvolinDb;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.DataHost
{
    /// <summary>
    /// Creates the data layer's COM classes as their host programs do and runs one job of theirs
    /// on the system database (&lt;ServerPath&gt;\AdminDB\ACSystem.db) or a batch's database.
    /// </summary>
    internal static class Program
    {
        private const string Usage = @"Galtarix.DataHost sql admin|batch:<BatchID> <SQL>       run SQL (make data)
Galtarix.DataHost idmap save <guid> <table> <column> <original> <new> [...]
Galtarix.DataHost idmap list|delete <guid>
Galtarix.DataHost idmap new <guid> <table> <column> <original>
Galtarix.DataHost idmap original <guid> <table> <column> <new>
Galtarix.DataHost subst <BatchDefID> [validate] | subst-value <value> | subst-xml <xml>
Galtarix.DataHost lock Admin|Publish|FieldType|DocumentClass|FolderClass|BatchClass [<name or id>] <seconds>
Galtarix.DataHost autofolder <BatchID>
Galtarix.DataHost oldversion";

        /// <summary>
        /// Exit codes are 0 after a job finishes, 2 for an empty or unknown job name, 1 for any
        /// exception, and for autofolder whatever AutoFolder returns (0 or 3).
        /// </summary>
        private static int Main(string[] args)
        {
            try
            {
                // With no arguments the empty string falls through to default, so the usage text
                // is printed instead of an index error.
                switch (args.Length == 0 ? "" : args[0])
                {
                    case "sql": Sql(args[1], args[2]); break;
                    case "idmap": IdMap(args); break;
                    // Any third argument turns path validation on, because its text is not
                    // checked: "subst 5 x" validates just as "subst 5 validate" does.
                    case "subst": Subst(int.Parse(args[1]), args.Length > 2); break;
                    case "subst-value": Console.WriteLine(new PathSubstitutions().Substitution(args[1], args[1])); break;
                    case "subst-xml": Console.WriteLine(new PathSubstitutions().XmlSubstitution(args[1])); break;
                    case "lock": Lock(args); break;
                    case "autofolder": return AutoFolder(int.Parse(args[1]));
                    case "oldversion": OldVersion(); break;
                    default: Console.Error.WriteLine(Usage); return 2;
                }
                return 0;
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e.GetType().Name + ": " + e.Message);
                return 1;
            }
        }

        private static KdoDatabase OpenSystem()
        {
            KdoDatabase oDb = new KdoDatabase();
            oDb.ActivatePassword = AscentInfo.DatabaseActivationPassword;
            oDb.Open();
            return oDb;
        }

        /// <summary>A batch's database, made with its Batch row when the batch has none yet.</summary>
        private static KdoDatabase OpenBatch(int nBatchID)
        {
            KdoDatabase oDb = new KdoDatabase();
            try
            {
                // Only a DorvolinDbException from opening leads to creating the batch; any other
                // exception goes on to Main's catch.
                oDb.OpenOldBatch(null, nBatchID);
            }
            catch (DorvolinDbException)
            {
                oDb.CreateBatch(null, 0, nBatchID, "Batch " + nBatchID);
            }
            return oDb;
        }

        private static void Sql(string strDatabase, string strSql)
        {
            // Anything other than exactly "admin" is read as "batch:<BatchID>". Substring(6) drops
            // the six-character prefix, so "batch:42" opens batch 42, and a non-numeric rest
            // throws FormatException.
            KdoDatabase oDb = strDatabase == "admin" ? OpenSystem() : OpenBatch(int.Parse(strDatabase.Substring(6)));
            Console.WriteLine("{0} rows changed", oDb.Execute(strSql, false));
            oDb.Close();
        }

        private static void IdMap(string[] args)
        {
            IAcisIdMap oMap = new AcisIdMap();
            string strGuid = args[2];
            switch (args[1])
            {
                case "save":
                    AcisMapInfoCollection oPairs = new AcisMapInfoCollection();
                    // Arguments after the guid are read four at a time (table, column, original,
                    // new), and only while a whole group remains. With "idmap save g T C 1 2 X"
                    // (length 8), one pair is saved and the trailing X is ignored.
                    for (int i = 3; i + 3 < args.Length; i += 4)
                        oPairs.AddIdMapInfo(strGuid, args[i], args[i + 1], int.Parse(args[i + 2]), int.Parse(args[i + 3]));
                    oMap.SaveIdTranslations(strGuid, oPairs);
                    Console.WriteLine("saved {0} pairs", oPairs.Count);
                    break;
                case "list":
                    foreach (IAcisIdMapInfo o in oMap.RetrieveIdTranslations(strGuid).AcisMapInfoCollection)
                        Console.WriteLine("{0} {1}.{2}: {3} -> {4}", o.BatchDefGUID, o.TableName, o.ColumnName, o.OriginalID, o.NewID);
                    break;
                case "new":
                    Console.WriteLine(oMap.RetrieveNewId(strGuid, args[3], args[4], int.Parse(args[5])));
                    break;
                case "original":
                    Console.WriteLine(oMap.RetrieveOriginalId(strGuid, args[3], args[4], int.Parse(args[5])));
                    break;
                case "delete":
                    oMap.DeleteIdTranslations(strGuid);
                    Console.WriteLine("deleted");
                    break;
            }
        }

        private static void Subst(int nBatchDefID, bool bValidate)
        {
            IPathSubstitutions oSubst = new PathSubstitutions();
            oSubst.ValidatePath = bValidate;
            KdoDatabase oDb = OpenSystem();
            // Substitutions run before the queries, so the printed ImageDir, release directories
            // and custom property values are the ones after substitution.
            oSubst.DoSubstitutions(oDb, nBatchDefID);
            KdoCommand oCommand = oDb.GetNewCommand("SELECT BatchDefID, ImageDir FROM BatchDef WHERE BatchDefID = @BatchDefID");
            oCommand.AddParameter("BatchDefID", nBatchDefID);
            Print(oCommand, "BatchDefID", "ImageDir");
            // The later queries change only the command text and add no parameter, so they rely on
            // the @BatchDefID parameter added above staying on the command.
            oCommand.Command = "SELECT * FROM ReleaseSetup WHERE BatchDefID = @BatchDefID";
            Print(oCommand, "ReleaseSetupID", "ConnectString", "ReleaseDir", "TextFileDir", "GaltarixPDFDir");
            oCommand.Command = "SELECT c.* FROM CustomProperty c JOIN ReleaseSetup r ON r.ReleaseSetupID = c.ReleaseSetupID WHERE r.BatchDefID = @BatchDefID";
            Print(oCommand, "CustomPropertyID", "Name", "Value");
            oDb.Close();
        }

        private static void Print(KdoCommand oCommand, params string[] astrFields)
        {
            KdoRecordset oRs = oCommand.OpenRecordset();
            // Rows are read until EOF, one line per row, with each listed field shown as
            // name=value and separated by two spaces; an empty result prints nothing.
            for (; !oRs.EOF; oRs.MoveNext())
                Console.WriteLine(string.Join("  ", Array.ConvertAll(astrFields, f => f + "=" + oRs.get_FieldValueString(f))));
            oRs.Close();
        }

        /// <summary>Seizes the semaphore through 039's wrapper, holds it, and lets it go.</summary>
        private static void Lock(string[] args)
        {
            // The hold time is always the last argument, and the item is the third argument only
            // when there are four or more. "lock Admin 5" holds for 5 s with an empty item; "lock
            // BatchClass 7 30" seizes batch class 7 for 30 s.
            int nSeconds = int.Parse(args[args.Length - 1]);
            string strItem = args.Length > 3 ? args[2] : "";
            // Holds the chosen wrapper's Relinquish, so the single call after the sleep releases
            // whichever semaphore was seized.
            Action relinquish;
            switch (args[1])
            {
                case "Admin": AdminSemaphore a = new AdminSemaphore(); a.Seize(); relinquish = a.Relinquish; break;
                case "Publish": PublishSemaphore p = new PublishSemaphore(); p.Seize(strItem); relinquish = p.Relinquish; break;
                // The id-based wrappers parse the item, so leaving it out throws FormatException
                // before anything is seized.
                case "FieldType": FieldTypeSemaphore t = new FieldTypeSemaphore(); t.Seize(int.Parse(strItem)); relinquish = t.Relinquish; break;
                case "DocumentClass": DocumentClassSemaphore d = new DocumentClassSemaphore(); d.Seize(int.Parse(strItem)); relinquish = d.Relinquish; break;
                case "FolderClass": FolderClassSemaphore f = new FolderClassSemaphore(); f.Seize(int.Parse(strItem)); relinquish = f.Relinquish; break;
                // Default covers BatchClass and also any lock name not listed above.
                default: BatchClassSemaphore b = new BatchClassSemaphore(); b.Seize(int.Parse(strItem)); relinquish = b.Relinquish; break;
            }
            Console.WriteLine("seized {0} {1}", args[1], strItem);
            Thread.Sleep(nSeconds * 1000);
            relinquish();
            Console.WriteLine("relinquished");
        }

        /// <summary>As the capture runtime does: hands the open batch database to AutoFolder.</summary>
        private static int AutoFolder(int nBatchID)
        {
            KdoDatabase oDb = OpenBatch(nBatchID);
            IAutoCreateFolders oFolders = new AutoCreateFolders();
            bool bDone = oFolders.AutoFolder(oDb);
            oFolders.Dispose();
            Console.WriteLine("AutoFolder: {0} {1}", bDone, oFolders.ErrorMessage);
            // The batch database is opened again to read back the folders and documents as
            // AutoFolder left them.
            oDb = OpenBatch(nBatchID);
            // Vals joins each folder's FolderField values into one comma-separated string per
            // folder row.
            Print(oDb.GetNewCommand("SELECT f.*, (SELECT group_concat(Value, ',') FROM FolderField WHERE FolderID = f.FolderID) AS Vals FROM BatchFolder f ORDER BY FolderID"),
                  "FolderID", "ParentFolderID", "FolderDefID", "OrderNumber", "Vals");
            Print(oDb.GetNewCommand("SELECT * FROM BatchDocument ORDER BY DocID"), "DocID", "FolderID", "OrderNumber", "Rejected", "Note");
            oDb.Close();
            // Exit code 3 keeps a failed AutoFolder apart from the 1 that Main uses for
            // exceptions.
            return bDone ? 0 : 3;
        }

        /// <summary>As 015 does before an upgrade: opens the previous version's database.</summary>
        private static void OldVersion()
        {
            OldVersionInfo oInfo = new OldVersionInfo(AscentInfo.ServerPath, AscentInfo.DatabaseActivationPassword);
            KdoDatabase oDb = oInfo.OpenDatabase();
            Console.WriteLine("Version {0}, database version {1}, folder {2}", oInfo.Version, oInfo.DatabaseVersion, oInfo.Folder);
            oDb.Close();
        }
    }
}
