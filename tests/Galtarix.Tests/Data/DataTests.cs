/*
 * Gives each test a fresh server folder through DataTest, then exercises the data layer against
 * it: ID translation maps, ACConfig path substitution, cross-process and in-process semaphores,
 * automatic folder building inside a batch, and opening a previous version's database. DataTest
 * points the ServerPath registry setting at a new temp folder with a Config subfolder; its Dispose
 * restores the old setting and deletes the folder, so tests share no files. OpenSystem seeds or
 * opens the system database, and Rows reads query results back as pipe-joined strings for compact
 * assertions.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Galtarix.ACIS.IDTranslation;
using Galtarix.AscentCapture.AdminDataSubstitutionCom;
using Galtarix.AscentCapture.CaptureDataObjectsCom;
using Galtarix.AscentCapture.FolderUtility;
using Galtarix.ConvertEngine;
using Galtarix.DorvolinDb;
using Galtarix.IDorvolinDb;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;
using Xunit;

namespace Galtarix.Tests.Data
{
    /// <summary>Each test runs on a server path of its own: a new system database and ACConfig.</summary>
    public abstract class DataTest : IDisposable
    {
        /// <summary>
        /// The N format gives 32 hex digits with no dashes, keeping each test instance's folder
        /// unique under the temp path.
        /// </summary>
        protected readonly string Server = Path.Combine(Path.GetTempPath(), "galtarix-data-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Read before the constructor changes the setting, so Dispose can write the earlier value
        /// back.
        /// </summary>
        private readonly object m_oServerPath = AscentInfo.GetRegistrySetting("ServerPath", null, false);

        protected DataTest()
        {
            Directory.CreateDirectory(Path.Combine(Server, "Config"));
            AscentInfo.SetRegistrySetting("ServerPath", Server, false);
        }

        public void Dispose()
        {
            // The setting is restored before the recursive delete removes everything the test
            // wrote under Server.
            AscentInfo.SetRegistrySetting("ServerPath", m_oServerPath, false);
            Directory.Delete(Server, true);
        }

        protected void WriteACConfig(string strXml)
        {
            File.WriteAllText(Path.Combine(Server, "Config", "ACConfig.xml"), strXml);
        }

        /// <summary>
        /// The caller owns the returned connection. Seeding calls close it at once with Close(),
        /// while queries keep it open to read results.
        /// </summary>
        protected static KdoDatabase OpenSystem(string strSql = null)
        {
            KdoDatabase oDb = new KdoDatabase();
            oDb.Open();
            if (strSql != null)
                oDb.Execute(strSql, false);
            return oDb;
        }

        /// <summary>The rows of a query, each as its fields joined by "|".</summary>
        protected static List<string> Rows(KdoDatabase oDb, string strSql, params string[] astrFields)
        {
            List<string> oRows = new List<string>();
            // The recordset is walked forward until EOF. Each row becomes the named fields' string
            // values in the order given, so an empty value leaves adjacent pipes; for example, 'A'
            // and '' give "A|".
            for (KdoRecordset oRs = oDb.OpenRecordset(strSql); !oRs.EOF; oRs.MoveNext())
                oRows.Add(string.Join("|", Array.ConvertAll(astrFields, f => oRs.get_FieldValueString(f))));
            return oRows;
        }
    }

    public class IdTranslationTests : DataTest
    {
        /// <summary>
        /// aoPairs is read in groups of four (table, column, original ID, new ID), so its length
        /// must be a multiple of four.
        /// </summary>
        private static AcisMapInfoCollection Pairs(string strGuid, params object[] aoPairs)
        {
            AcisMapInfoCollection oPairs = new AcisMapInfoCollection();
            for (int i = 0; i < aoPairs.Length; i += 4)
                oPairs.AddIdMapInfo(strGuid, (string)aoPairs[i], (string)aoPairs[i + 1], (int)aoPairs[i + 2], (int)aoPairs[i + 3]);
            return oPairs;
        }

        [Fact]
        public void SavedPairsAreFoundBothWaysWithOrWithoutBracesAndDeleted()
        {
            string strGuid = Guid.NewGuid().ToString();
            string strBraced = "{" + strGuid.ToUpperInvariant() + "}";
            IAcisIdMap oMap = new AcisIdMap();
            // Pairs are saved under a lowercase unbraced GUID. The lookups below use the braced
            // uppercase form and a lowercase table name and still expect the same IDs.
            oMap.SaveIdTranslations(strGuid, Pairs(strGuid, "BatchDef", "BatchDefID", 5, 12, "DocumentDef", "DocumentDefID", 7, 31));

            // From the cache of the map that saved them, and from the database through a new map.
            Assert.Equal(12, oMap.RetrieveNewId(strBraced, "BatchDef", "BatchDefID", 5));
            Assert.Equal(7, oMap.RetrieveOriginalId(strBraced, "documentdef", "DocumentDefID", 31));
            Assert.Equal(12, new AcisIdMap().RetrieveNewId(strBraced, "BatchDef", "BatchDefID", 5));
            Assert.Equal(7, new AcisIdMap().RetrieveOriginalId(strGuid, "DocumentDef", "DocumentDefID", 31));
            // A pair that was never saved gives 0 from RetrieveNewId rather than an error.
            Assert.Equal(0, new AcisIdMap().RetrieveNewId(strGuid, "BatchDef", "BatchDefID", 6));

            IAcisIdMap oRead = new AcisIdMap();
            List<string> oPairs = new List<string>();
            foreach (IAcisIdMapInfo o in oRead.RetrieveIdTranslations(strBraced).AcisMapInfoCollection)
                oPairs.Add(o.TableName + "." + o.ColumnName + " " + o.OriginalID + ">" + o.NewID);
            oPairs.Sort();
            Assert.Equal(new[] { "BatchDef.BatchDefID 5>12", "DocumentDef.DocumentDefID 7>31" }, oPairs);
            // The map filled by RetrieveIdTranslations answers lookups for that setup as well.
            Assert.Equal(31, oRead.RetrieveNewId(strGuid, "DocumentDef", "DocumentDefID", 7));

            oMap.DeleteIdTranslations(strBraced);
            Assert.Equal(0, new AcisIdMap().RetrieveNewId(strGuid, "BatchDef", "BatchDefID", 5));
            // Deletion must reach the database, leaving AcisIdMap with no rows at all, not just
            // none for this GUID.
            Assert.Empty(Rows(OpenSystem(), "SELECT * FROM AcisIdMap", "NewID"));
        }

        [Fact]
        public void PairsSavedLaterForTheCachedSetupAreFoundAndAMissingPairIsAnError()
        {
            string strGuid = Guid.NewGuid().ToString("B");
            IAcisIdMap oMap = new AcisIdMap();
            oMap.SaveIdTranslations(strGuid, Pairs(strGuid, "BatchDef", "BatchDefID", 5, 12));
            oMap.SaveIdTranslations(strGuid, Pairs("no GUID", "BatchDef", "BatchDefID", 6, 13)); // saved under strGuid

            Assert.Equal(12, oMap.RetrieveNewId(strGuid, "BatchDef", "BatchDefID", 5));
            Assert.Equal(13, oMap.RetrieveNewId(strGuid, "BatchDef", "BatchDefID", 6));
            // RetrieveOriginalId on a missing pair throws, carrying the AcisMapInfoNotFound code
            // and the missing ID 99 in its message.
            DorvolinException e = Assert.Throws<DorvolinException>(() => oMap.RetrieveOriginalId(strGuid, "BatchDef", "BatchDefID", 99));
            Assert.Equal((int)AcisIdMap.AcisTranslationErrorEnum.AcisMapInfoNotFound, e.Error);
            Assert.Contains("99", e.Message);
        }
    }

    public class SubstitutionTests : DataTest
    {
        /// <summary>
        /// These are the full paths of the images and release folders created under Server, used as
        /// substitution targets and in expected values.
        /// </summary>
        private string m_strImages;
        private string m_strRelease;

        private void Setup()
        {
            m_strImages = Directory.CreateDirectory(Path.Combine(Server, "images")).FullName;
            m_strRelease = Directory.CreateDirectory(Path.Combine(Server, "release")).FullName;
            // ACConfig maps two folders that exist, a DSN string, a folder under Server that is
            // never created, and 'ignored' to an empty value. The seed rows spell paths as
            // \\OLD\Images and \\Old\Release, so the expected results imply case-insensitive
            // matching.
            WriteACConfig("<ACConfig><AdminDataSubstitution>" +
                "<Replace Old='\\\\old\\images' New='" + m_strImages + "'/><Replace Old='\\\\old\\release' New='" + m_strRelease + "'/>" +
                "<Replace Old='DSN=Old' New='DSN=New'/><Replace Old='\\\\old\\gone' New='" + Path.Combine(Server, "gone") + "'/>" +
                "<Replace Old='ignored' New=''/></AdminDataSubstitution></ACConfig>");
            // Batch class 1, with its release setup and custom properties, is the target. Batch
            // class 2 has a matching image path that must stay unchanged, and the 'Other' property
            // has PathSubstitution 0.
            OpenSystem(@"INSERT INTO BatchDef (BatchDefID, Name, ImageDir) VALUES (1, 'Invoices', '\\OLD\Images'), (2, 'Other', '\\old\images');
                INSERT INTO ReleaseSetup VALUES (1, 1, 'Text', 'DSN=Old', '\\old\release', '', '" + Server + @"');
                INSERT INTO CustomProperty (ReleaseSetupID, Name, Value, PathSubstitution)
                VALUES (1, 'Target', '\\Old\Release', 1), (1, 'Other', 'ignored', 0)").Close();
        }

        [Fact]
        public void DoSubstitutionsRewritesTheBatchClassPathsFromACConfig()
        {
            Setup();
            IPathSubstitutions oSubst = new PathSubstitutions();
            // ValidatePath turns on the existence check for substituted paths, which the
            // missing-folder test relies on for error 100.
            oSubst.ValidatePath = true;
            KdoDatabase oDb = OpenSystem();
            oSubst.DoSubstitutions(oDb, 1);

            // DoSubstitutions must not leave a transaction open on the caller's connection.
            Assert.False(oDb.IsInTransaction);
            Assert.Equal(new[] { m_strImages, @"\\old\images" }, Rows(oDb, "SELECT * FROM BatchDef ORDER BY BatchDefID", "ImageDir"));
            // Only ConnectString and ReleaseDir change. The empty TextFileDir and the Server path
            // in GaltarixPDFDir match no Old value.
            Assert.Equal(new[] { "DSN=New|" + m_strRelease + "||" + Server },
                         Rows(oDb, "SELECT * FROM ReleaseSetup", "ConnectString", "ReleaseDir", "TextFileDir", "GaltarixPDFDir"));
            // 'ignored' stays because its row has PathSubstitution 0, even though ACConfig lists a
            // replacement for it.
            Assert.Equal(new[] { m_strRelease, "ignored" }, Rows(oDb, "SELECT * FROM CustomProperty ORDER BY CustomPropertyID", "Value"));
        }

        [Fact]
        public void AMissingSubstitutedPathFailsWithError100AndChangesNothing()
        {
            Setup();
            // The Target property now needs the substitution to the gone folder, which does not
            // exist, so validation must fail.
            OpenSystem(@"UPDATE CustomProperty SET Value = '\\old\gone' WHERE Name = 'Target'").Close();
            IPathSubstitutions oSubst = new PathSubstitutions();
            oSubst.ValidatePath = true;
            KdoDatabase oDb = OpenSystem();

            DorvolinException e = Assert.Throws<DorvolinException>(() => oSubst.DoSubstitutions(oDb, 1));
            Assert.Equal(100, e.Error);
            // The failure undoes everything: no transaction stays open, and rows handled by the
            // same call keep their old values, including the original letter case.
            Assert.False(oDb.IsInTransaction);
            Assert.Equal(@"\\OLD\Images", Rows(oDb, "SELECT * FROM BatchDef WHERE BatchDefID = 1", "ImageDir")[0]);
            Assert.Equal("DSN=Old", Rows(oDb, "SELECT * FROM ReleaseSetup", "ConnectString")[0]);
        }

        [Fact]
        public void XmlSubstitutionReplacesMatchingAttributesAndTextOnly()
        {
            Setup();
            IPathSubstitutions oSubst = new PathSubstitutions();
            Assert.True(oSubst.HasSubstitution());
            // An attribute or element text equal to an Old value is replaced whole, while text
            // that only begins with one (\\old\images\sub) is kept. The output is reserialized
            // with double-quoted attributes.
            Assert.Equal("<S Dir=\"" + m_strRelease + "\"><P>" + m_strImages + "</P><K a=\"x\">\\\\old\\images\\sub</K></S>",
                         oSubst.XmlSubstitution("<S Dir='\\\\old\\release'><P>\\\\OLD\\Images</P><K a='x'>\\\\old\\images\\sub</K></S>"));
            // Substitution returns 'ignored' for these arguments even though ACConfig maps it to
            // an empty New value.
            Assert.Equal("ignored", oSubst.Substitution("ignored", "ignored"));

            WriteACConfig("<ACConfig />");
            // A new instance reads the rewritten ACConfig. With no AdminDataSubstitution section
            // there is nothing to replace, and the XML only comes back reserialized.
            oSubst = new PathSubstitutions();
            Assert.False(oSubst.HasSubstitution());
            Assert.Equal("<S Dir=\"\\\\old\\release\" />", oSubst.XmlSubstitution("<S Dir='\\\\old\\release'/>"));
        }
    }

    public class SemaphoreTests : DataTest
    {
        [Fact]
        public void ASemaphoreHeldByAnotherProcessRefusesUntilItsHolderEnds()
        {
            string strHost = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Galtarix.DataHost.exe");
            // The helper is run under mono to hold the Admin semaphore, with 60 as its last
            // argument. The test blocks on its first output line so it never tries to seize before
            // the helper has.
            ProcessStartInfo oStart = new ProcessStartInfo("mono", "\"" + strHost + "\" lock Admin 60") { UseShellExecute = false, RedirectStandardOutput = true };
            using (Process oHolder = Process.Start(oStart))
            {
                Assert.Equal("seized Admin ", oHolder.StandardOutput.ReadLine());
                AdminSemaphore oAdmin = new AdminSemaphore();
                Assert.Throws<DorvolinDbException>(() => oAdmin.Seize());
                BatchClassSemaphore oBatchClass = new BatchClassSemaphore();
                // A batch class semaphore is separate from the Admin one, so seizing it succeeds
                // while Admin is held elsewhere.
                oBatchClass.Seize(4);
                oBatchClass.Relinquish();

                // The holder is killed rather than allowed to release, so the next Seize shows the
                // semaphore is freed when its process ends.
                oHolder.Kill();
                oHolder.WaitForExit();
                oAdmin.Seize();
                oAdmin.Dispose();
            }
        }

        [Fact]
        public void ASemaphoreHeldInThisProcessRefusesUntilRelinquished()
        {
            FolderClassSemaphore oFirst = new FolderClassSemaphore();
            oFirst.Seize(3);
            FolderClassSemaphore oSecond = new FolderClassSemaphore();
            // Two instances in one process conflict on the same folder class ID 3 until the first
            // relinquishes.
            Assert.Throws<DorvolinDbException>(() => oSecond.Seize(3));
            oFirst.Relinquish();
            oSecond.Seize(3);
            oSecond.Dispose();
        }
    }

    public class AutoFolderTests : DataTest
    {
        // Customer folders (level 1, a unique value, blank an error) hold Year folders (level 2, a
        // unique value, blank a value).
        private const string Batch = @"
            INSERT INTO FolderDef VALUES (1, 'Customer', 1, 2), (2, 'Year', 2, 3);
            INSERT INTO FolderIndexField VALUES (10, 1, 'CustomerNo', 1), (20, 2, 'Year', 1);
            INSERT INTO BatchDocument (DocID, OrderNumber) VALUES (1, 1), (2, 2), (3, 3), (4, 4), (5, 5), (6, 6);
            INSERT INTO DocumentFolderField (DocID, IndexFieldID, Value) VALUES
              (1, 10, 'A'), (1, 20, '2023'), (2, 10, 'B'), (2, 20, '2023'), (3, 10, 'a'), (3, 20, '2024'),
              (4, 10, 'A'), (4, 20, '2023'), (5, 10, '{0}'), (5, 20, '2024'), (6, 10, 'B'), (6, 20, '2024')";

        /// <summary>
        /// Creates batch 42 of batch class 1 from the system database, then seeds the folder
        /// classes and six documents. The argument replaces the {0} placeholder as document 5's
        /// customer value.
        /// </summary>
        private static KdoDatabase NewBatch(string strDoc5Customer)
        {
            KdoDatabase oDb = new KdoDatabase();
            oDb.CreateBatch(OpenSystem(), 1, 42, "Batch 42");
            oDb.Execute(string.Format(Batch, strDoc5Customer), false);
            return oDb;
        }

        private static List<string> Folders(KdoDatabase oDb)
        {
            // Each row is FolderID|ParentFolderID|FolderDefID|Value, with an empty parent for
            // top-level Customer folders.
            return Rows(oDb, "SELECT f.*, v.Value FROM BatchFolder f JOIN FolderField v ON v.FolderID = f.FolderID ORDER BY f.FolderID",
                        "FolderID", "ParentFolderID", "FolderDefID", "Value");
        }

        private static List<string> Documents(KdoDatabase oDb)
        {
            // Each row is FolderID|OrderNumber|Rejected|Note, one per document in DocID order.
            return Rows(oDb, "SELECT * FROM BatchDocument ORDER BY DocID", "FolderID", "OrderNumber", "Rejected", "Note");
        }

        [Fact]
        public void AutoFolderBuildsTheFolderTreeFromTheDocumentsValues()
        {
            KdoDatabase oDb = NewBatch("b");
            IAutoCreateFolders oFolders = new AutoCreateFolders();
            Assert.True(oFolders.AutoFolder(oDb));
            Assert.Equal("", oFolders.ErrorMessage);

            KdoDatabase oBatch = new KdoDatabase();
            // Reopening batch 42 on a new connection shows the folders were stored, not just held
            // by oDb.
            oBatch.OpenOldBatch(null, 42);
            // Customer values match regardless of case, so documents 1, 3 and 4 (A, a, A) share
            // folder 1, and document 5 ('b') joins B's folder 3. Folders are numbered as first
            // met: document 1 makes 1 and 2, document 2 makes 3 and 4, document 3 makes 5, and
            // document 5 makes 6. OrderNumber is the position within the folder, so documents 1
            // and 4 are 1 and 2 in folder 2.
            Assert.Equal(new[] { "1||1|A", "2|1|2|2023", "3||1|B", "4|3|2|2023", "5|1|2|2024", "6|3|2|2024" }, Folders(oBatch));
            Assert.Equal(new[] { "2|1|0|", "4|1|0|", "5|1|0|", "2|2|0|", "6|1|0|", "6|2|0|" }, Documents(oBatch));
        }

        [Fact]
        public void ABlankUniqueValueRejectsTheDocumentKeepsTheFoldersMadeAndARerunFilesTheRest()
        {
            KdoDatabase oDb = NewBatch("");
            IAutoCreateFolders oFolders = new AutoCreateFolders();
            Assert.False(oFolders.AutoFolder(oDb));
            string strNote = "The folder index field 10 is blank, but its folder class needs a unique value.";
            Assert.Equal(strNote, oFolders.ErrorMessage);
            Assert.Equal(new[] { "1||1|A", "2|1|2|2023", "3||1|B", "4|3|2|2023", "5|1|2|2024" }, Folders(oDb));
            // Processing stops at document 5, which is rejected with the message as its note.
            // Documents 5 and 6 stay unfiled with order numbers 1 and 2, while folders 1 to 5 made
            // before the error are kept.
            Assert.Equal(new[] { "2|1|0|", "4|1|0|", "5|1|0|", "2|2|0|", "|1|1|" + strNote, "|2|0|" }, Documents(oDb));

            oDb.Execute("UPDATE DocumentFolderField SET Value = 'B' WHERE DocID = 5 AND IndexFieldID = 10", false);
            // After document 5 gets a value, a rerun reuses the existing folders, makes folder 6
            // for B/2024, and files documents 5 and 6 there. Document 5 keeps its rejection and
            // note.
            Assert.True(new AutoCreateFolders().AutoFolder(oDb));
            Assert.Equal(new[] { "1||1|A", "2|1|2|2023", "3||1|B", "4|3|2|2023", "5|1|2|2024", "6|3|2|2024" }, Folders(oDb));
            Assert.Equal(new[] { "6|1|1|" + strNote, "6|2|0|" }, Documents(oDb).GetRange(4, 2));
        }
    }

    public class OldVersionTests : DataTest
    {
        [Fact]
        public void OldVersionInfoOpensThePreviousVersionsDatabaseWithItsVersionsAndFolder()
        {
            WriteACConfig("<ACConfig><PreviousVersion>9.0</PreviousVersion></ACConfig>");
            OpenSystem("UPDATE DatabaseVars SET DatabaseVersion = 90").Close();
            // With PreviousVersion 9.0 in ACConfig and DatabaseVersion 90 in the system database,
            // the info reports AC_90, version 90 and the Capture9 folder under Server with a
            // trailing backslash.
            OldVersionInfo oInfo = new OldVersionInfo(Server, "password");
            KdoDatabase oDb = oInfo.OpenDatabase();

            Assert.True(oDb.IsOpen);
            Assert.Equal(ACVersionsEnum.AC_90, oInfo.Version);
            Assert.Equal(90, (int)oInfo.DatabaseVersion);
            Assert.Equal(Path.Combine(Server, "Capture9") + "\\", oInfo.Folder);
            oDb.Close();

            WriteACConfig("<ACConfig><PreviousVersion>10.0</PreviousVersion></ACConfig>");
            // A PreviousVersion of 10.0 makes OpenDatabase throw InvalidOperationException.
            Assert.Throws<InvalidOperationException>(() => new OldVersionInfo(Server, "password").OpenDatabase());
        }
    }
}
