/*
 * Drives the report viewer's forms and classes in tests. Each fixture derives from
 * ReportViewerTest, which snapshots the user's viewer registry values, writes a database
 * configuration naming the system database, and restores the registry in Dispose. Private members
 * of the viewer are reached by reflection through Call and Field. A modal dialog is answered by a
 * timer started before the call that opens it, because that call blocks until the dialog closes.
 * Assertions read message box texts from Boxes.Messages.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Galtarix.AscentCapture.ReportViewer;
using Galtarix.KHelpFinder;
using Galtarix.PFCapture;
using Galtarix.PrivateProfileData;
using Galtarix.RENLETEC.Configuration;
using Galtarix.Tests.Data;
using Microsoft.Win32;
using Xunit;
using CrystalDecisions.Shared;

namespace Galtarix.Tests.ReportViewer
{
    /// <summary>
    /// The report viewer (046) on a server path of its own, whose database configuration points
    /// the report engine stand-in at the system database. Its forms are driven as a user would:
    /// a timer acts on each modal dialog when it opens; message boxes are closed and kept. The
    /// viewer's settings of the user are put back as they were.
    /// </summary>
    public abstract class ReportViewerTest : DataTest, IDisposable
    {
        /// <summary>
        /// Opened under Registry.CurrentUser by both the constructor and Dispose, so the snapshot
        /// and the restore act on the same key.
        /// </summary>
        private const string cm_strSettings = AscentInfo.AscentHKLM + @"\ReportViewer";
        /// <summary>Made by each test on its own thread, whose message loops close the boxes.</summary>
        protected Dialogs Boxes;
        /// <summary>
        /// Name-to-value snapshot of the key, taken before the test changes anything; Dispose
        /// deletes every name not in it and writes every entry back.
        /// </summary>
        private readonly Dictionary<string, object> m_oSettings = new Dictionary<string, object>();

        protected ReportViewerTest()
        {
            // CreateSubKey opens the key or creates it if absent, so on a first run the snapshot
            // is empty and Dispose deletes every value the test added.
            using (RegistryKey oKey = Registry.CurrentUser.CreateSubKey(cm_strSettings))
            {
                foreach (string strName in oKey.GetValueNames())
                    m_oSettings[strName] = oKey.GetValue(strName);
            }
            // Written after the snapshot, so Dispose later puts the user's own value back; with it
            // false, the viewer is not set to show its select form at start.
            new ReportViewerInfo().ShowSelectFormAtAppStart = false;
            // Opens the system database through DataTest and closes it at once, before the
            // configuration below names its file.
            OpenSystem().Close();
            // The configuration names SQLServer as the DBMS and the ACSystem.db file under AdminDB
            // as the database; WithoutADbmsTheReportsConnectTo deletes this file to make a report
            // fail.
            File.WriteAllText(Path.Combine(Server, "Config", "DorvolinDb.xml"),
                "<DorvolinDb><DBMS>SQLServer</DBMS><DatabaseName>" + Path.Combine(Server, "AdminDB", "ACSystem.db") + "</DatabaseName></DorvolinDb>");
        }

        /// <summary>
        /// Hides DataTest.Dispose with new. Boxes is disposed first, then the registry is restored,
        /// then the base cleanup runs.
        /// </summary>
        public new void Dispose()
        {
            if (Boxes != null)
                Boxes.Dispose();
            using (RegistryKey oKey = Registry.CurrentUser.CreateSubKey(cm_strSettings))
            {
                // Except leaves only names added during the test, so they are deleted; the loop
                // below then overwrites changed values, with the registry kind inferred from each
                // stored object's type.
                foreach (string strName in oKey.GetValueNames().Except(m_oSettings.Keys))
                    oKey.DeleteValue(strName);
                foreach (KeyValuePair<string, object> o in m_oSettings)
                    oKey.SetValue(o.Key, o.Value);
            }
            base.Dispose();
        }

        /// <summary>
        /// Invokes a method by name and argument count; passing a Type as oTarget calls a static
        /// method. When several overloads share that count, the first one GetMethods returns is
        /// used; if none matches, First throws InvalidOperationException.
        /// </summary>
        protected static object Call(object oTarget, string strMethod, params object[] aoArgs)
        {
            Type t = oTarget as Type ?? oTarget.GetType();
            MethodInfo m = t.GetMethods(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static)
                .First(x => x.Name == strMethod && x.GetParameters().Length == aoArgs.Length);
            try
            {
                // A null target makes Invoke call the method as static.
                return m.Invoke(oTarget is Type ? null : oTarget, aoArgs);
            }
            catch (TargetInvocationException e)
            {
                // Unwraps the reflection wrapper so the test sees the invoked method's own
                // exception type and message.
                throw e.InnerException;
            }
        }

        /// <summary>
        /// GetField with these flags finds only instance fields visible on the runtime type, so a
        /// private field of a base class is not found; GetField then returns null and GetValue
        /// throws NullReferenceException.
        /// </summary>
        protected static T Field<T>(object oTarget, string strField)
        {
            return (T)oTarget.GetType().GetField(strField, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(oTarget);
        }

        /// <summary>Once a form of type T (and of that name) opens as a dialog, runs the action on it.</summary>
        protected static void When<T>(Action<T> fnAct, string strName = null) where T : Form
        {
            // A Windows Forms timer ticks on the UI thread, so the tick still runs while the
            // dialog's modal loop pumps messages; it polls every 100 ms.
            Timer oTimer = new Timer { Interval = 100 };
            oTimer.Tick += delegate
            {
                // Only visible forms match, so a form that has been created but not yet shown is
                // skipped; a null strName matches any name.
                T frm = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible && (strName == null || f.Name == strName));
                if (frm != null)
                {
                    // Disposed before the action runs, so the action runs once even if it opens
                    // another form of the same type.
                    oTimer.Dispose();
                    fnAct(frm);
                }
            };
            oTimer.Start();
        }

        /// <summary>
        /// Creates the folder if it is missing, overwrites any existing file, and returns the full
        /// path.
        /// </summary>
        protected string WriteReport(string strFolder, string strFile, string strXml)
        {
            Directory.CreateDirectory(strFolder);
            string strPath = Path.Combine(strFolder, strFile);
            File.WriteAllText(strPath, strXml);
            return strPath;
        }

        /// <summary>A report without a date range: the form types and their documents.</summary>
        protected string FormTypeReport()
        {
            // Because the XML has no DateRangeTitle text, opening this report shows no parameters
            // form; the rows are sorted by form type name.
            return WriteReport(Path.Combine(Server, "Reports"), "FormTypes.rpt",
                "<Report Title='Form Types'><Command>SELECT FormTypeName AS Form, Documents FROM StatsFormType ORDER BY FormTypeName</Command></Report>");
        }

        /// <summary>
        /// Each report's title is its file name without extension, and the remaining three
        /// arguments are empty. DoEvents lets the messages queued by Show be handled before the
        /// form is returned.
        /// </summary>
        protected ReportViewerForm ShowViewer(params string[] astrReports)
        {
            ReportViewerForm frm = new ReportViewerForm();
            foreach (string strFile in astrReports)
                frm.AddReport(strFile, Path.GetFileNameWithoutExtension(strFile), "", "", "");
            frm.Show();
            Application.DoEvents();
            return frm;
        }

        protected static string PageText(ReportViewerForm frm)
        {
            // The page's text, as the tests read it after each navigation.
            return Dialogs.Find<TextBox>(frm, "txtPage").Text;
        }

        protected static MenuItem Menu(ReportViewerForm frm, string strName)
        {
            // Menu items are private fields of the form, looked up by field name.
            return Field<MenuItem>(frm, strName);
        }
    }

    public class ReportViewerStartTests : ReportViewerTest
    {
        /// <summary>Answers the login dialog with each password in turn, then cancels it.</summary>
        private static bool Validate(ReportViewerForm frm, string strUser, params string[] astrPasswords)
        {
            // One password is taken for each time the login dialog is found open.
            Queue<string> oPasswords = new Queue<string>(astrPasswords);
            // The timer lives only while ValidateUser runs and is disposed as soon as it returns.
            using (Timer oTimer = new Timer { Interval = 100 })
            {
                oTimer.Tick += delegate
                {
                    Form f = Application.OpenForms["LoginForm"];
                    // A tick does nothing while the login form is missing or hidden, or while any
                    // other form is open beside it.
                    if (f == null || !f.Visible || Application.OpenForms.Count > 1)
                        return;
                    // Once the passwords run out, Cancel is clicked; ValidateUser then returns
                    // false, as the login test asserts for a call with no passwords.
                    if (oPasswords.Count == 0)
                    {
                        Dialogs.Find<Button>(f, "btnCancel").PerformClick();
                        return;
                    }
                    Dialogs.Find<TextBox>(f, "txtUserID").Text = strUser;
                    Dialogs.Find<TextBox>(f, "txtPassword").Text = oPasswords.Dequeue();
                    Dialogs.Find<Button>(f, "btnOK").PerformClick();
                };
                oTimer.Start();
                // ValidateUser is invoked by reflection on the ReportViewerMain type with a
                // profile capture and the form. It blocks while the login dialog is shown, and the
                // timer above answers that dialog.
                using (ProfileCapture oProfiles = new ProfileCapture())
                    return (bool)Call(typeof(ReportViewerMain), "ValidateUser", oProfiles, frm);
            }
        }

        [Fact]
        public void Login_AsksUntilValidOrCancel_NeedsTheReportViewerRight_AndTheAdministrationRightMakesAnAdministrator()
        {
            Boxes = new Dialogs();
            using (ProfileData oAdmin = new ProfileData())
            using (ReportViewerForm frm = new ReportViewerForm())
            {
                oAdmin.InitProfileData();
                // A user without rights; its primary key is needed below to grant the right.
                int nUser = oAdmin.AddUser("viewer", "pw", "Viewer", "", false, 0, "", false).PrimaryKey;

                // The password is right, but the user lacks the viewer right, so the login fails
                // with the message below.
                Assert.False(Validate(frm, "viewer", "pw"));
                Assert.Equal("You do not have the right to run the Report Viewer.", Boxes.Messages.Last());

                // A wrong password is told and asked again; Cancel ends the login.
                oAdmin.AddProfileRight(nUser, (int)TableType.tbPROFILE, "6");
                // "wrong" is refused with a message, then "pw" succeeds; the user still has no
                // administration right.
                Assert.True(Validate(frm, "viewer", "wrong", "pw"));
                Assert.Equal("The user ID or password is not valid.", Boxes.Messages.Last());
                Assert.False(frm.HasAdminRights);
                Assert.False(Validate(frm, "viewer"));

                // Admin with an empty password, from the data InitProfileData sets up, logs in
                // with administrator rights.
                Assert.True(Validate(frm, "Admin", ""));
                Assert.True(frm.HasAdminRights);
            }
        }

        [Fact]
        public void ReportList_TitlesComeFromFileNamesOrTheLanguageMap_AndABadReportIsShownAsAnError()
        {
            Boxes = new Dialogs();
            // ExePath is pointed at Server\exe so the list is read from its Reports folder; the
            // old value is restored in finally.
            string strExe = Path.Combine(Server, "exe");
            string strReports = Path.Combine(strExe, "Reports");
            // The report with a DateRangeTitle text is listed with a trailing ellipsis, as the
            // assertion below expects; the report without one is not.
            WriteReport(strReports, "01Batch Summary.rpt", "<Report Title='Batch Summary'><Text Name='DateRangeTitle'>Created</Text><Command>SELECT 1</Command></Report>");
            WriteReport(strReports, "02Documents.rpt", "<Report Title='Documents' Comments='All documents'><Command>SELECT 1</Command></Report>");
            WriteReport(strReports, "03Broken.rpt", "not a report");
            // The map gives 02Documents the menu title Dokumente, while the select list still
            // shows the report's own title, Documents.
            WriteReport(strReports, "LanguageMap.xml", "<Map><Report><EnglishName>02Documents</EnglishName><NativeName>Dokumente</NativeName></Report></Map>");
            object oExe = AscentInfo.GetRegistrySetting("ExePath", null, false);
            AscentInfo.SetRegistrySetting("ExePath", strExe, false);
            try
            {
                using (ReportViewerForm frm = new ReportViewerForm())
                {
                    Call(typeof(ReportViewerMain), "LoadReportList", frm);
                    string[] astrMenu = Menu(frm, "menuReports").MenuItems.Cast<MenuItem>().Select(m => m.Text).ToArray();
                    // The test does not fix the order of the two report items, so they are sorted
                    // before the comparison.
                    Assert.Equal(new[] { "Batch Summary...", "Dokumente" }, astrMenu.Take(2).OrderBy(s => s));
                    // After the reports come a separator and the Select Report item.
                    Assert.Equal(new[] { "-", "&Select Report..." }, astrMenu.Skip(2));
                    // Single also asserts that exactly one message box appeared, for the
                    // unreadable 03Broken.rpt.
                    Assert.Contains("03Broken.rpt\" could not be loaded.", Boxes.Messages.Single());

                    // The select form is a private field of the main form.
                    SelectReportForm frmSelect = Field<SelectReportForm>(frm, "m_frmSelect");
                    ListBox lst = Dialogs.Find<ListBox>(frmSelect, "lstReports");
                    // Choosing an item fills lblDescription from the report's Comments attribute
                    // and sets SelectedReport to its path.
                    lst.SelectedItem = lst.Items.Cast<object>().Single(o => o.ToString() == "Documents");
                    Assert.Equal("All documents", Dialogs.Find<Label>(frmSelect, "lblDescription").Text);
                    Assert.EndsWith("02Documents.rpt", frmSelect.SelectedReport);
                }
            }
            finally
            {
                AscentInfo.SetRegistrySetting("ExePath", oExe, false);
            }
        }

        [Fact]
        public void WithNoReports_TheViewerOffersToInstall_AndFindsSetupWhereTheUserSays()
        {
            Boxes = new Dialogs();
            // With no report added, one message box appears and export stays disabled.
            using (ReportViewerForm frm = ShowViewer())
            {
                Assert.Contains("No report could be loaded.", Boxes.Messages.Single());
                Assert.False(Menu(frm, "menuFileExport").Enabled);

                string strMedia = Path.Combine(Server, "media");
                WriteReport(Path.Combine(strMedia, "Reports"), "Setup.exe", "");
                string strSetup = @"Reports\Setup.exe";
                // Setup.exe under media\Reports is returned whether or not the arguments are
                // empty.
                Assert.Equal(Path.Combine(strMedia, strSetup), Call(frm, "GetInstallPath", strMedia, new string[0]));
                Assert.Equal(Path.Combine(strMedia, strSetup), Call(frm, "GetInstallPath", strMedia, new[] { "/nodisc", strMedia }));
                // With empty media and only /nodisc, the result is an empty string.
                Assert.Equal("", Call(frm, "GetInstallPath", "", new[] { "/nodisc" }));
                WriteReport(Path.Combine(Server, "WrkInst", "Reports"), "Setup.exe", "");
                // Once Setup.exe exists under Server\WrkInst\Reports, that path is returned ahead
                // of the media path.
                Assert.Equal(Path.Combine(Server, "WrkInst", strSetup), Call(frm, "GetInstallPath", strMedia, new string[0]));
            }
        }

        [Fact]
        public void HelpTopics_OfTheMainWindowAndItsDialogs()
        {
            Boxes = new Dialogs();
            using (ReportViewerForm frm = new ReportViewerForm())
            using (FindForm frmFind = new FindForm())
            using (ReportParametersForm frmRange = new ReportParametersForm("R", "Created", new DateRangeItem(DateRangeItem.Default)))
            {
                // The main form's help handler is called by reflection, then each dialog's
                // ShowHelp, in that order.
                Call(frm, "menuHelpTopics_Click", null, EventArgs.Empty);
                frmFind.ShowHelp();
                frmRange.ShowHelp();
                // Skip(Count - 3) keeps the last three requests in call order; each is compared by
                // its text after '#'.
                Assert.Equal(new[] { "56263", "56260", "56259" }, KChmHlpClass.Asked.Skip(KChmHlpClass.Asked.Count - 3).Select(s => s.Split('#')[1]));
            }
        }
    }

    public class ReportViewerReportTests : ReportViewerTest
    {
        [Fact]
        public void AReportShowsTheStatisticsOfTheDateRangeChosen()
        {
            Boxes = new Dialogs();
            // One batch is dated today and one in 2001; with the range form accepted as shown,
            // only today's batch appears on the page.
            string strToday = DateTime.Today.ToString("yyyy-MM-dd");
            OpenSystem("INSERT INTO StatsBatch (BatchID, BatchName, BatchClassName, StartDateTime) VALUES "
                + "(1, 'Recent', 'Invoices', '" + strToday + " 10:00:00'), (2, 'Ancient', 'Orders', '2001-01-01 10:00:00')").Close();
            // The report is loaded from the Reports folder of the test output directory.
            string strReport = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Reports", "01Batch Summary.rpt");
            using (ReportViewerForm frm = ShowViewer(strReport))
            {
                bool bAsked = false;
                // Registered before the click, because the click blocks while the parameters form
                // is modal.
                When<ReportParametersForm>(f => { bAsked = true; Dialogs.Find<Button>(f, "cmdOK").PerformClick(); });
                Menu(frm, "menuReports").MenuItems[0].PerformClick();
                Assert.True(bAsked);
                // Columns appear in the page text separated by two spaces.
                Assert.Contains("Recent  Invoices", PageText(frm));
                Assert.DoesNotContain("Ancient", PageText(frm));
                Assert.True(Menu(frm, "menuFileExport").Enabled);

                // Refresh, once the page count is final, asks for the range again; cancelled, the
                // report stays as shown, with its commands when the viewer next updates them.
                DateTime dtEnd = DateTime.Now.AddSeconds(20);
                // Waits up to 20 seconds for tmrReportPending to stop, pumping messages so it can.
                while (Field<Timer>(frm, "tmrReportPending").Enabled && DateTime.Now < dtEnd)
                    Application.DoEvents();
                When<ReportParametersForm>(f => Dialogs.Find<Button>(f, "cmdCancel").PerformClick());
                Menu(frm, "menuViewRefresh").PerformClick();
                // Called directly so the menu state is checked as the viewer's own update sets it.
                Call(frm, "EnableDisableControls");
                Assert.Contains("Recent  Invoices", PageText(frm));
                Assert.True(Menu(frm, "menuFileExport").Enabled);
                // No message box at all, either from the report or from the cancelled refresh.
                Assert.Empty(Boxes.Messages);
            }
        }

        [Fact]
        public void WithoutADbmsTheReportsConnectTo_AReportEndsInAnError()
        {
            Boxes = new Dialogs();
            // Without the configuration file written by the base constructor, opening the report
            // ends in the single message below and export stays off.
            File.Delete(Path.Combine(Server, "Config", "DorvolinDb.xml"));
            using (ReportViewerForm frm = ShowViewer(FormTypeReport()))
            {
                Menu(frm, "menuReports").MenuItems[0].PerformClick();
                Assert.Contains("The reports cannot connect to the database system \"SQLite\".", Boxes.Messages.Single());
                Assert.False(Menu(frm, "menuFileExport").Enabled);
            }
        }

        [Fact]
        public void Pages_GoToPage_AndFindText()
        {
            Boxes = new Dialogs();
            // Inserts 35 rows, Form01 to Form35, with 1 to 35 documents; that is enough for two
            // pages.
            OpenSystem("WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 35) "
                + "INSERT INTO StatsFormType (BatchID, FormTypeName, Documents, StartDateTime) SELECT i, printf('Form%02d', i), i, '2020-01-01' FROM n").Close();
            using (ReportViewerForm frm = ShowViewer(FormTypeReport()))
            {
                Menu(frm, "menuReports").MenuItems[0].PerformClick();
                Application.DoEvents();
                // On the first page, Previous is disabled; on the last page, Next is disabled.
                Assert.Contains("Page 1 of 2", PageText(frm));
                Assert.False(Menu(frm, "menuViewPrevious").Enabled);
                Menu(frm, "menuViewNext").PerformClick();
                Assert.Contains("Form35", PageText(frm));
                Assert.False(Menu(frm, "menuViewNext").Enabled);
                Assert.True(Menu(frm, "menuViewFirst").Enabled);

                // Go To Page refuses a page past the last; the user then types one within.
                When<SetValueForm>(f =>
                {
                    f.Value = 3;
                    Dialogs.Find<Button>(f, "cmdOK").PerformClick();
                    f.Value = 1;
                    Dialogs.Find<Button>(f, "cmdOK").PerformClick();
                });
                Menu(frm, "menuViewGoToPage").PerformClick();
                Assert.Equal("Enter a number from 1 through 2.", Boxes.Messages.Last());
                Assert.Contains("Page 1 of 2", PageText(frm));

                // The lowercase search matches Form33, which moves the view from page 1 to page 2.
                FindForm.FindEventArgs e = new FindForm.FindEventArgs("form33");
                Call(frm, "frmFind_FindText", null, e);
                Assert.True(e.Found);
                Assert.Contains("Page 2 of 2", PageText(frm));
                // A second search for the same text finds nothing more and shows a message.
                e = new FindForm.FindEventArgs("form33");
                Call(frm, "frmFind_FindText", null, e);
                Assert.False(e.Found);
                Assert.Equal("The text was not found.", Boxes.Messages.Last());
            }
        }

        [Fact]
        public void Zoom_InOutFromTheComboAndCustom_KeepsWithin25And400()
        {
            Boxes = new Dialogs();
            using (ReportViewerForm frm = ShowViewer(FormTypeReport()))
            {
                Menu(frm, "menuReports").MenuItems[0].PerformClick();
                ComboBox cbo = Field<ComboBox>(frm, "cboZoom");
                // The page's font size follows the zoom: 36 at 400% means 9 at 100%.
                Func<float> size = () => Dialogs.Find<TextBox>(frm, "txtPage").Font.Size;

                cbo.Text = "300%";
                // Zoom in doubles and then caps: 300 becomes 600, which is capped at 400. Zoom out
                // halves: 75 becomes 37.5, shown as 38, then 19, which is raised to 25.
                Menu(frm, "menuViewZoomIn").PerformClick();
                Assert.Equal("400%", cbo.Text);
                // The zoom is saved to the viewer settings, which Dispose restores.
                Assert.Equal(400, new ReportViewerInfo().Zoom);
                Assert.Equal(36f, size(), 1);

                cbo.Text = "75%";
                Menu(frm, "menuViewZoomOut").PerformClick();
                Assert.Equal("38%", cbo.Text);
                Menu(frm, "menuViewZoomOut").PerformClick();
                Assert.Equal("25%", cbo.Text);

                Menu(frm, "menuViewZoomWidth").PerformClick();
                Assert.Equal("Page Width", cbo.Text);
                Menu(frm, "menuViewZoomIn").PerformClick();
                // From Page Width, Zoom In gives 200%.
                Assert.Equal("200%", cbo.Text);

                // Custom zoom forces a value past the limits to the nearest one; so does the combo.
                When<SetValueForm>(f => { f.Value = 900; Dialogs.Find<Button>(f, "cmdOK").PerformClick(); });
                Menu(frm, "menuViewZoomCustom").PerformClick();
                Assert.Equal("400%", cbo.Text);
                cbo.Text = "10%";
                // Enter in the combo applies its text; 10 is raised to 25.
                Call(frm, "cboZoom_KeyPress", cbo, new KeyPressEventArgs('\r'));
                Assert.Equal("25%", cbo.Text);
                // A number too large for the zoom is no zoom, as text is not: back to the page width.
                cbo.Text = "9999999999%";
                Call(frm, "cboZoom_KeyPress", cbo, new KeyPressEventArgs('\r'));
                Assert.Equal("Page Width", cbo.Text);
                Assert.Empty(Boxes.Messages);
            }
        }

        [Fact]
        public void ExcelExportsLeaveOutThePageNumbers_OtherFormatsKeepThem()
        {
            Boxes = new Dialogs();
            OpenSystem("INSERT INTO StatsFormType (BatchID, FormTypeName, Documents, StartDateTime) VALUES (1, 'Invoice', 5, '2020-01-01')").Close();
            string strXls = Path.Combine(Server, "r.xls"), strPdf = Path.Combine(Server, "r.pdf");
            // The report is used directly, without the form; one row fits on one page.
            using (ACReport oReport = new ACReport(FormTypeReport()))
            {
                Assert.Equal(1, oReport.LastPage);
                oReport.ExportToDisk(ExportFormatType.Excel, strXls);
                oReport.ExportToDisk(ExportFormatType.PortableDocFormat, strPdf);
            }
            // Both exports are read as plain text to look for the row and the page footer.
            Assert.Contains("Invoice  5", File.ReadAllText(strXls));
            Assert.DoesNotContain("Page 1 of 1", File.ReadAllText(strXls));
            Assert.Contains("Page 1 of 1", File.ReadAllText(strPdf));
        }

        [Fact]
        public void ReportInfo_IsReadAgainOnlyWhenTheFileChanges()
        {
            Boxes = new Dialogs();
            // The cached title is tied to the file's last write time.
            string strFile = WriteReport(Path.Combine(Server, "Reports"), "Cached.rpt", "<Report Title='Old' />");
            DateTime dtmWrite = new DateTime(2020, 1, 1, 12, 0, 0);
            File.SetLastWriteTime(strFile, dtmWrite);
            using (ACReport oReport = new ACReport(strFile))
                Assert.Equal("Old", oReport.ReportTitle);
            File.WriteAllText(strFile, "<Report Title='New' />");
            // The content changes but the write time is set back, so the old title is still read.
            File.SetLastWriteTime(strFile, dtmWrite);
            using (ACReport oReport = new ACReport(strFile))
                Assert.Equal("Old", oReport.ReportTitle);
            // A write time one minute later makes the file read again.
            File.SetLastWriteTime(strFile, dtmWrite.AddMinutes(1));
            using (ACReport oReport = new ACReport(strFile))
                Assert.Equal("New", oReport.ReportTitle);
        }
    }

    public class ReportViewerStatisticsTests : ReportViewerTest
    {
        /// <summary>
        /// Total rows across the four statistics tables.
        /// </summary>
        private int Count()
        {
            return int.Parse(Rows(OpenSystem(), "SELECT (SELECT COUNT(*) FROM StatsBatch) + (SELECT COUNT(*) FROM StatsBatchModule) + (SELECT COUNT(*) FROM StatsModuleLaunch) + (SELECT COUNT(*) FROM StatsFormType) AS N", "N")[0]);
        }

        [Fact]
        public void DeleteThrough_DeletesTheStatisticsUpToThatDay_AndDeleteAllTheRest()
        {
            Boxes = new Dialogs();
            // Inserts batch 1 at 23:59 on 1 March and batch 2 at midnight on 2 March, 1500
            // February launches and one April launch, one January batch module, and one May form
            // type: 1505 rows.
            OpenSystem("INSERT INTO StatsBatch (BatchID, StartDateTime) VALUES (1, '2020-03-01 23:59:00'), (2, '2020-03-02 00:00:00');"
                + "WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 1500) "
                + "INSERT INTO StatsModuleLaunch (ModuleName, StartDateTime) SELECT 'Scan', '2020-02-01' FROM n;"
                + "INSERT INTO StatsModuleLaunch (ModuleName, StartDateTime) VALUES ('Scan', '2020-04-01');"
                + "INSERT INTO StatsBatchModule (BatchID, ModuleName, StartDateTime) VALUES (1, 'Scan', '2020-01-01');"
                + "INSERT INTO StatsFormType (BatchID, FormTypeName, StartDateTime) VALUES (1, 'Invoice', '2020-05-01')").Close();

            // Through 1 March includes that whole day: batch 1, the 1500 launches and the batch
            // module go. Batch 2, the April launch and the May form type remain, which makes 3.
            new StatsData().DeleteThrough(null, new DateTime(2020, 3, 1));
            Assert.Equal(new[] { "2" }, Rows(OpenSystem(), "SELECT BatchID FROM StatsBatch", "BatchID"));
            Assert.Equal(3, Count());

            new StatsData().DeleteAll(null);
            Assert.Equal(0, Count());
        }

        [Fact]
        public void DeletingStatistics_NeedsTheAdministrationRight()
        {
            Boxes = new Dialogs();
            using (ReportViewerForm frm = new ReportViewerForm())
            {
                // A new form has no administration right, so the handler refuses with one message.
                Call(frm, "menuToolsDeleteStats_Click", null, EventArgs.Empty);
                Assert.Equal("Only an administrator can delete statistics.", Boxes.Messages.Single());
            }
        }
    }
}
