/*
 * Tests run a cabinet wrapper and an import/export facade in process, under one temporary root per
 * test instance. xUnit builds a new instance for each test, so each test gets its own root and its
 * own saved copy of the ServerPath registry setting. Dispose writes that setting back and deletes
 * the root with everything below it. The export/import test moves a batch class from one server
 * path to another through a cab file. InDialog presses OK on the progress dialog so that each
 * blocking transfer returns.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CabLibCom;
using Galtarix.AscentCapture.ImportExportCom;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Configuration;
using Xunit;

namespace Galtarix.Tests.ImportExport
{
    /// <summary>031's cabinet wrapper and 057's import/export facade as their COM clients use them.</summary>
    public class ImportExportComTests : IDisposable
    {
        /// <summary>
        /// Only a path: the folder itself is made by the first Folder call, since CreateDirectory
        /// also creates missing parents.
        /// </summary>
        private readonly string m_strRoot = Path.Combine(Path.GetTempPath(), "galtarix-impexpcom-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Read when the instance is built, before a test changes the setting, so that Dispose can
        /// put it back.
        /// </summary>
        private readonly object m_oServerPath = AscentInfo.GetRegistrySetting("ServerPath", null, false);

        public void Dispose()
        {
            AscentInfo.SetRegistrySetting("ServerPath", m_oServerPath, false);
            Directory.Delete(m_strRoot, true);
        }

        private string Folder(string strName)
        {
            // CreateDirectory returns the folder whether or not it existed already, so a second
            // call with the same name is harmless and gives the same path.
            return Directory.CreateDirectory(Path.Combine(m_strRoot, strName)).FullName;
        }

        [Fact]
        public void ACabHoldsTheFolderWithItsSubfolders()
        {
            string strFrom = Folder("from");
            Directory.CreateDirectory(Path.Combine(strFrom, "Scripts"));
            File.WriteAllText(Path.Combine(strFrom, "admin.xml"), "<Admin/>");
            File.WriteAllText(Path.Combine(strFrom, "Scripts", "a.sbl"), "script");
            string strTo = Folder("to");
            // The destination already holds an admin.xml with other content, so the check below
            // proves that decompressing overwrites it.
            File.WriteAllText(Path.Combine(strTo, "admin.xml"), "older");
            string strCab = Path.Combine(m_strRoot, "admin.cab");

            Cab oCab = new Cab();
            oCab.CompressFolder(strCab, strFrom);
            oCab.DecompressFolder(strCab, strTo);

            // A cabinet file begins with the ASCII signature MSCF, so the first four bytes show
            // that a real cab was written.
            Assert.Equal("MSCF", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(strCab), 0, 4));
            Assert.Equal("<Admin/>", File.ReadAllText(Path.Combine(strTo, "admin.xml")));
            Assert.Equal("script", File.ReadAllText(Path.Combine(strTo, "Scripts", "a.sbl")));
        }

        /// <summary>Runs a job of the facade's progress dialog, doing the user's part: OK once the job is done. Answers the dialog's text.</summary>
        private static string InDialog(Action oJob)
        {
            string strText = null;
            // A Windows Forms timer ticks on this thread's message loop, which the modal dialog
            // keeps pumping while oJob blocks, so the handler runs while the job is still inside
            // the dialog.
            using (Timer oTimer = new Timer { Interval = 100 })
            {
                oTimer.Tick += (s, e) =>
                {
                    // Only a visible form named frmMain counts; until it appears, each tick does
                    // nothing.
                    Form oDialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == "frmMain" && f.Visible);
                    Button oButton = oDialog == null ? null : Dialogs.Find<Button>(oDialog, "btnCancel");
                    // The button named btnCancel is clicked only once its text reads OK, which the
                    // handler takes as the job being finished.
                    if (oButton != null && oButton.Text == "OK")
                    {
                        // Caption and message are joined with a newline, giving for example
                        // Export, a newline, then Transfer started... as the export check expects.
                        strText = Dialogs.Find<Label>(oDialog, "lblCaption").Text + "\n" + Dialogs.Find<TextBox>(oDialog, "txtMsg").Text;
                        oButton.PerformClick();
                    }
                };
                oTimer.Start();
                oJob();
            }
            // Stays null if the dialog never reached OK.
            return strText;
        }

        [Fact]
        public void TheAdministrationModuleExportsIntoACabAndImportsFromIt()
        {
            // First half: export from server path A, whose database gets one batch class row.
            AscentInfo.SetRegistrySetting("ServerPath", Folder("A"), false);
            KdoDatabase oDb = new KdoDatabase();
            oDb.Open();
            oDb.Execute("INSERT INTO BatchDef (Name, ImageDir) VALUES ('Invoices', 'C:\\img')");
            string strCab = Path.Combine(m_strRoot, "export.cab");
            Work oWork = new Work();
            oWork.SetDatabase(oDb);
            oWork.SourceDirectory = AscentInfo.ServerPath;
            oWork.DestinationDirectory = Folder("export");
            oWork.CreateDestinationDirectory();
            oWork.TransferType = TransferDirection.ExportToXml;
            oWork.ImportExportBatchClassData = true;
            oWork.Add("Invoices");
            oWork.Title = "Export";
            // Transfer writes the cab to strCab while the progress dialog is open.
            Assert.Contains("Export\nTransfer started...", InDialog(() => oWork.Transfer(strCab)));
            oWork.Dispose();
            oDb.Close();

            // Second half: a fresh server path B whose database already has a batch class named
            // Invoices, so the import meets a duplicate.
            AscentInfo.SetRegistrySetting("ServerPath", Folder("B"), false);
            oDb = new KdoDatabase();
            oDb.Open();
            oDb.Execute("INSERT INTO BatchDef (Name) VALUES ('Invoices')");
            oWork = new Work();
            oWork.SetDatabase(oDb);
            oWork.SourceDirectory = Folder("in");
            // Unpack extracts the cab into the in folder, and its dialog text ends with Completed!
            // and CRLF.
            Assert.EndsWith("Completed!\r\n", InDialog(() => oWork.Unpack(strCab)));
            oWork.DestinationDirectory = AscentInfo.ServerPath;
            // With DuplicateIfExist the existing Invoices stays, and the imported class is added
            // under a new name.
            oWork.TransferMode = TransferMode.DuplicateIfExist;
            oWork.PopFromSrc();
            // PopFromSrc fills the list of names from the unpacked source, here just Invoices.
            Assert.Equal(new[] { "Invoices" }, Enumerable.Range(0, oWork.Count).Select(i => oWork[i]));
            oWork.ImportExportBatchClassData = true;
            Assert.Contains("Imported the batch class Invoices", InDialog(() => oWork.Transfer("")));
            Assert.Equal(new object[] { "Invoices" }, oWork.OldNameCollection.Cast<object>());
            // The old name maps to the new row's ID, 2. That row keeps ImageDir C:\img from server
            // A, while its name gains the suffix (2).
            Assert.Equal(2, oWork.GetNewBatchDefIDFromOldName("Invoices"));
            KdoRecordset oRs = oDb.OpenRecordset("SELECT Name, ImageDir FROM BatchDef WHERE BatchDefID = 2");
            Assert.Equal("Invoices (2)|C:\\img", oRs.get_FieldValueString("Name") + "|" + oRs.get_FieldValueString("ImageDir"));
            oWork.Dispose();
            oDb.Close();
        }
    }
}
