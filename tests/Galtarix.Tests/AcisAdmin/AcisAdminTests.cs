/*
 * Drives the ACIS administration dialogs and the profile manager against a test database, then
 * asserts on the rows they leave and the message boxes they raise. Every test class inherits
 * AcisAdminTest, whose constructor seeds two batch definitions and the profile 'Branch' (id 10)
 * before each test. A test first queues message-box answers in Boxes.Answers and builds a Script
 * of steps, each keyed by a dialog type. It then calls a modal Show method on Admin, and the
 * Script's timers run the steps inside that call's message loop. Once the call returns, disposing
 * the Script rethrows any step's error, and the test reads Boxes.Messages and the database through
 * Query.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Galtarix.Acis.Admin;
using Galtarix.ACIS.ACISConfiguration;
using Galtarix.ACIS.ACISInterface;
using Galtarix.IKdoLib;
using Galtarix.Tests.Data;
using Galtarix.Tests.Licensing;
using Xunit;

namespace Galtarix.Tests.AcisAdmin
{
    /// <summary>
    /// The ACIS administration dialogs (001) as the administration host calls them, on a server path
    /// of their own, with a licence server of their own (it holds no licence).
    /// </summary>
    public abstract class AcisAdminTest : DataTest, IDisposable
    {
        /// <summary>
        /// Created again for each test, since xUnit makes a new test-class instance per test, and
        /// released in Dispose after the message boxes.
        /// </summary>
        private readonly TestLicenceServer m_oLicenseServer = new TestLicenceServer();
        /// <summary>
        /// Tests enqueue answers in Boxes.Answers before the dialog raises its message boxes, then
        /// read the texts shown from Boxes.Messages, index 0 being the first shown.
        /// </summary>
        protected readonly Dialogs Boxes = new Dialogs();
        /// <summary>
        /// Each Show call opens a dialog; with true the call is modal and returns only after a
        /// Script step closes the dialog.
        /// </summary>
        protected readonly IACISAdminCom Admin = new ACISAdminCom();

        protected AcisAdminTest()
        {
            // Rows the tests rely on: batch definitions 1 'Invoices' and 2 'Orders', which the
            // dialogs list by name, and profile 10 'Branch'.
            Sql("INSERT INTO BatchDef (BatchDefID, Name, Description) VALUES (1, 'Invoices', 'Supplier invoices'), (2, 'Orders', 'Purchase orders');" +
                "INSERT INTO AcisProfile (ProfileID, Name) VALUES (10, 'Branch')");
        }

        public new void Dispose()
        {
            Boxes.Dispose();
            m_oLicenseServer.Dispose();
            base.Dispose();
        }

        /// <summary>
        /// Runs the statements through the connection that OpenSystem opens and closes it at once;
        /// several statements go in one string, separated by semicolons.
        /// </summary>
        protected static void Sql(string strSql)
        {
            OpenSystem(strSql).Close();
        }

        /// <summary>
        /// Rows are joined by ';' and, as the tests expect, each row's fields by '|': two sites
        /// ordered by SiteName give "Boston|1;Denver|2", and a NULL field comes out empty, as in
        /// "30|".
        /// </summary>
        protected static string Query(string strSql, params string[] astrFields)
        {
            KdoDatabase oDb = OpenSystem();
            string strRows = string.Join(";", Rows(oDb, strSql, astrFields));
            oDb.Close();
            return strRows;
        }

        /// <summary>
        /// The tripled braces in the format string yield one literal brace on each side of the
        /// fresh upper-case GUID; bLicensed goes into HasLicensesAssigned as 1 or 0, which decides
        /// whether the site takes licences.
        /// </summary>
        protected static void AddSite(string strName, int nProfileID, bool bLicensed)
        {
            Sql(string.Format("INSERT INTO AcisRemoteSite (SiteGUID, SiteName, ProfileID, HasLicensesAssigned) VALUES ('{{{0}}}', '{1}', {2}, {3})",
                Guid.NewGuid().ToString().ToUpperInvariant(), strName, nProfileID, bLicensed ? 1 : 0));
        }

        /// <summary>
        /// Returns the GUID that AddSite stored, braces included; the name must match one site,
        /// since several rows would come back joined by ';'.
        /// </summary>
        protected static string SiteGuid(string strName)
        {
            return Query("SELECT SiteGUID FROM AcisRemoteSite WHERE SiteName = '" + strName + "'", "SiteGUID");
        }

        protected static T Find<T>(Control oOwner, string strName) where T : Control
        {
            return Dialogs.Find<T>(oOwner, strName);
        }

        /// <summary>
        /// Sets Selected on every item, so exactly the items whose text matches end up selected and
        /// any earlier selection is cleared.
        /// </summary>
        protected static void Select(ListView oList, string strText)
        {
            foreach (ListViewItem oItem in oList.Items)
                oItem.Selected = oItem.Text == strText;
        }

        /// <summary>
        /// Runs each step on the dialog of its type once it is the one on top (no message box open),
        /// one step a timer tick; after a minute every dialog is closed, so that a test does not hang.
        /// A step that opens a dialog runs on until it closes: the next steps go on with a new timer.
        /// </summary>
        protected sealed class Script : IDisposable
        {
            /// <summary>
            /// Steps in the order Then added them, each paired with the exact form type it waits
            /// for; a subclass of that type does not match.
            /// </summary>
            private readonly Queue<KeyValuePair<Type, Action<Form>>> m_oSteps = new Queue<KeyValuePair<Type, Action<Form>>>();
            /// <summary>
            /// Every timer started, including those stopped after a step, so that Dispose can
            /// release them all.
            /// </summary>
            private readonly List<Timer> m_oTimers = new List<Timer>();
            /// <summary>
            /// The one-minute limit counts from when the Script is made, which is before the dialog
            /// is shown.
            /// </summary>
            private readonly DateTime m_dtEnd = DateTime.Now.AddMinutes(1);
            /// <summary>
            /// The exception a step threw, kept so that Dispose can rethrow it on the test thread.
            /// </summary>
            private Exception m_oError;

            /// <summary>
            /// Ticking starts at once, but these are Windows Forms timers, so their ticks only run
            /// once a message loop runs, such as that of the modal dialog.
            /// </summary>
            public Script()
            {
                Start();
            }

            private void Start()
            {
                Timer oTimer = new Timer { Interval = 100 };
                oTimer.Tick += Tick;
                oTimer.Start();
                m_oTimers.Add(oTimer);
            }

            /// <summary>
            /// Wraps the step in a cast so the queue holds one delegate type, and returns the
            /// Script so steps chain in order.
            /// </summary>
            public Script Then<T>(Action<T> fnStep) where T : Form
            {
                m_oSteps.Enqueue(new KeyValuePair<Type, Action<Form>>(typeof(T), f => fnStep((T)f)));
                return this;
            }

            private void Tick(object sender, EventArgs e)
            {
                // Before the dialog opens there is no form to act on, so the tick does nothing.
                if (Application.OpenForms.Count == 0)
                    return;
                if (DateTime.Now > m_dtEnd)
                {
                    // Closes from the last opened form downwards, so a dialog on top closes before
                    // its owner and the modal call can return.
                    for (int i = Application.OpenForms.Count - 1; i >= 0; i--)
                        Application.OpenForms[i].Close();
                    return;
                }
                Form oTop = Application.OpenForms[Application.OpenForms.Count - 1];
                // The tick stops its own timer and starts a fresh one before the step runs. A step
                // that opens a modal dialog, as cmdSaveAs does, stays in PerformClick until that
                // dialog closes. Meanwhile the fresh timer ticks in the dialog's message loop and
                // carries out the following steps.
                if (m_oSteps.Count > 0 && m_oSteps.Peek().Key == oTop.GetType())
                {
                    ((Timer)sender).Stop();
                    Start();
                    try
                    {
                        m_oSteps.Dequeue().Value(oTop);
                    }
                    catch (Exception oError)
                    {
                        // The remaining steps are dropped and the top form is disposed, so the
                        // modal call returns instead of waiting out the minute.
                        m_oError = oError;
                        m_oSteps.Clear();
                        oTop.Dispose();
                    }
                }
            }

            /// <summary>A step's error fails the test.</summary>
            public void Dispose()
            {
                // Timers are disposed before the error is thrown, so a failing step leaves no
                // timer ticking into the next test.
                m_oTimers.ForEach(t => t.Dispose());
                if (m_oError != null)
                    throw new InvalidOperationException("A step failed", m_oError);
            }
        }
    }

    public class SiteManagerTests : AcisAdminTest
    {
        [Fact]
        public void ALicenceShortfallOffersLocalProcessingAndASiteThatIsRoutedToStays()
        {
            // Both sites start in profile 2, and only Boston is marked as holding licences.
            AddSite("Boston", 2, true);
            AddSite("Denver", 2, false);
            // Profile 10 gets a 'Validation Station' feature licence row and a module row routing
            // index.exe to Denver, so the Branch profile routes to Denver.
            Sql("INSERT INTO AcisProfileFeatureLicense VALUES (10, 5, 'Validation Station', 1);" +
                "INSERT INTO AcisProfileModule VALUES (10, 0, 'index.exe', 2, '" + SiteGuid("Denver") + "')");
            // Answers the licence-shortfall message; after this Yes the test expects Boston in
            // profile 1 rather than Branch.
            Boxes.Answers.Enqueue(DialogResult.Yes);
            using (new Script()
                .Then<ACISSiteForm>(f =>
                {
                    Select(Find<ListView>(f, "lvwRemoteSites"), "Boston");
                    ComboBox cboProfile = Find<ComboBox>(f, "cboSiteProfileName");
                    cboProfile.SelectedItem = "Branch";
                    cboProfile.Focus();
                    // Assigning SelectedItem in code does not raise SelectionChangeCommitted,
                    // which ComboBox raises only for user changes, so the protected
                    // OnSelectionChangeCommitted is invoked through reflection to run the form's
                    // handler.
                    typeof(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(cboProfile, new object[] { EventArgs.Empty });
                })
                .Then<ACISSiteForm>(f =>
                {
                    Select(Find<ListView>(f, "lvwRemoteSites"), "Denver");
                    // Removal is refused because Branch routes a module to Denver; the second
                    // message names that profile.
                    Find<Button>(f, "cmdRemove").PerformClick();
                })
                .Then<ACISSiteForm>(f => f.Close()))
            {
                // Modal: the call returns only after the third step closes the form.
                Admin.ShowSiteManagerDialog(true);
            }
            Assert.Contains("\"Validation Station\" licenses to assign the profile \"Branch\"", Boxes.Messages[0]);
            Assert.Contains("these profiles route modules to them: Branch", Boxes.Messages[1]);
            // Boston moved to profile 1 after the Yes, and Denver still exists in profile 2.
            Assert.Equal("Boston|1;Denver|2", Query("SELECT SiteName, ProfileID FROM AcisRemoteSite ORDER BY SiteName", "SiteName", "ProfileID"));
        }

        [Fact]
        public void ANonModalDialogStaysOpenUntilItIsClosed()
        {
            // With false the dialog does not block, so the call returns with the form open and no
            // Script is needed.
            Admin.ShowSiteManagerDialog(false);
            ACISSiteForm oForm = Application.OpenForms.OfType<ACISSiteForm>().Single();
            Assert.True(oForm.Visible);
            // Closing a form shown modelessly disposes it, which the last assertion checks.
            oForm.Close();
            Assert.True(oForm.IsDisposed);
        }
    }

    public class ProfileTests : AcisAdminTest
    {
        [Fact]
        public void SaveKeepsTheEditsOfEveryTab()
        {
            AddSite("Denver", 10, false);
            using (new Script()
                .Then<ACISProfileForm>(f =>
                {
                    Find<TabControl>(f, "tabProperties").SelectedIndex = 1;
                    Find<RadioButton>(f, "optSelectedBatch").Checked = true;
                    Select(Find<ListView>(f, "lvwAvailBatch"), "Orders");
                    Find<Button>(f, "cmdAddBatch").PerformClick();
                    Find<CheckBox>(f, "chkRetainImages").Checked = false;
                    Find<RadioButton>(f, "optNeverPoll").Checked = true;
                    // One Save is expected to store all the edits above, whichever tab each
                    // control sits on.
                    Find<Button>(f, "cmdSave").PerformClick();
                })
                .Then<ACISProfileForm>(f => f.Close()))
            {
                Admin.ShowProfilePropertiesDialog(true);
            }
            Assert.Empty(Boxes.Messages);
            // Expected row: AllBatchClasses 0 from optSelectedBatch, RetainImages 0,
            // RSAPollingInterval -86400 from optNeverPoll, and batch class 2 'Orders'. The JOIN
            // yields one row per batch class, so any other class left in the profile would add a
            // second row.
            Assert.Equal("0|0|-86400|2", Query("SELECT AllBatchClasses, p.RetainImages, RSAPollingInterval, BatchClassID FROM AcisProfile p " +
                "JOIN AcisProfileBatchClass USING (ProfileID) WHERE ProfileID = 10", "AllBatchClasses", "RetainImages", "RSAPollingInterval", "BatchClassID"));
        }

        [Fact]
        public void SaveAsCopiesTheEditsIntoANewProfile()
        {
            using (new Script()
                .Then<ACISProfileForm>(f =>
                {
                    Find<CheckBox>(f, "chkRetainImages").Checked = false;
                    // Opens ACISSaveAsForm modally, so this step stays inside PerformClick until
                    // that form closes, and the next step runs from the fresh timer.
                    Find<Button>(f, "cmdSaveAs").PerformClick();
                })
                .Then<ACISSaveAsForm>(f =>
                {
                    Find<TextBox>(f, "txtProfileName").Text = "Copy";
                    Find<Button>(f, "cmdOK").PerformClick();
                })
                .Then<ACISProfileForm>(f => f.Close()))
            {
                Admin.ShowProfilePropertiesDialog(true);
            }
            // Branch keeps RetainImages 1 and only Copy has 0, so SaveAs wrote the edit to the new
            // profile alone; SystemProfile = 0 leaves the built-in profiles out.
            Assert.Equal("Branch|1;Copy|0", Query("SELECT Name, RetainImages FROM AcisProfile WHERE SystemProfile = 0 ORDER BY Name", "Name", "RetainImages"));
        }

        [Fact]
        public void SaveWithTooFewLicencesMovesTheLicensedSitesToLocalProcessingUnsaved()
        {
            Sql("INSERT INTO AcisProfileFeatureLicense VALUES (10, 5, 'Validation Station', 1)");
            AddSite("Boston", 10, true);
            // The OK acknowledges the shortfall message; the No answers the box that follows it,
            // after which the profile's edit is expected to stay unsaved.
            Boxes.Answers.Enqueue(DialogResult.OK);
            Boxes.Answers.Enqueue(DialogResult.No);
            using (new Script()
                .Then<ACISProfileForm>(f =>
                {
                    Find<CheckBox>(f, "chkRetainImages").Checked = false;
                    Find<Button>(f, "cmdSave").PerformClick();
                })
                .Then<ACISProfileForm>(f => f.Close()))
            {
                Admin.ShowProfilePropertiesDialog(true);
            }
            Assert.Contains("does not have enough \"Validation Station\" licenses for its remote sites: Boston", Boxes.Messages[0]);
            // Boston was moved to profile 1 even though the profile itself was not saved, as the
            // RetainImages of 1 shows.
            Assert.Equal("1", Query("SELECT ProfileID FROM AcisRemoteSite", "ProfileID"));
            Assert.Equal("1", Query("SELECT RetainImages FROM AcisProfile WHERE ProfileID = 10", "RetainImages"));
        }
    }

    public class RemoteSettingsTests : AcisAdminTest
    {
        [Fact]
        public void RemoteSettingsAreEditedOnlyWhenTheSiteHasThemAndControlsThem()
        {
            // With no AcisPollingSettings row the dialog is not shown and the call returns -1.
            Assert.Equal(-1, Admin.ShowRSARemoteDialog(true));
            // With the row as inserted, the settings are under central control and the dialog
            // again refuses with -1; the UPDATE below clears CentralControl so that it opens.
            Sql("INSERT INTO AcisPollingSettings VALUES (1, 1, '2026-12-01 06:00:00', 7200, 300, 3600, 600, 0)");
            Assert.Equal(-1, Admin.ShowRSARemoteDialog(true));
            Assert.Contains("has no polling settings", Boxes.Messages[0]);
            Assert.Contains("controlled by its central site", Boxes.Messages[1]);

            Sql("UPDATE AcisPollingSettings SET CentralControl = 0");
            using (new Script().Then<ACISRemotePollingSettingsForm>(f =>
            {
                // The 4 entered here is expected back as 14400 (4 × 3600), while the retry values
                // 300 and 3600 keep what was inserted.
                Find<NumericUpDown>(f, "ctlPoll").Value = 4;
                Find<Button>(f, "cmdOK").PerformClick();
            }))
            {
                Admin.ShowRSARemoteDialog(true);
            }
            Assert.Equal("14400|300|3600", Query("SELECT * FROM AcisPollingSettings", "RSAPollingInterval", "RSARetryInterval", "RSARetryMax"));
        }

        [Fact]
        public void BatchStatusIntervalShowsInMinutesWhenWholeAndIsSavedInSeconds()
        {
            // Only the batch status interval is set, to 120; the other columns stay NULL.
            Sql("INSERT INTO AcisPollingSettings (AcisPollingSettingsID, InteractivePollingInterval) VALUES (1, 120)");
            string strShown = null;
            using (new Script().Then<ACISBatchProcessingPollingSettingsForm>(f =>
            {
                NumericUpDown ctlInterval = Find<NumericUpDown>(f, "ctlBatchStatusSetting");
                ComboBox cboUnit = Find<ComboBox>(f, "cboTimeUnit");
                // Read before the edit: 120 seconds is a whole number of minutes, so the form is
                // expected to show "2 Minutes".
                strShown = ctlInterval.Value + " " + cboUnit.Text;
                // Unit index 0 stores the entered value as it stands, so 30 is saved as 30;
                // RSAPollingInterval, never set, reads back empty.
                cboUnit.SelectedIndex = 0;
                ctlInterval.Value = 30;
                Find<Button>(f, "cmdOK").PerformClick();
            }))
            {
                Admin.ShowBatchStatusSettingDialog(true);
            }
            Assert.Equal("2 Minutes", strShown);
            Assert.Equal("30|", Query("SELECT * FROM AcisPollingSettings", "InteractivePollingInterval", "RSAPollingInterval"));
        }
    }

    public class CentralSiteTests : AcisAdminTest
    {
        [Fact]
        public void ABatchClassOverridesTheCentralSiteRouting()
        {
            using (new Script()
                .Then<ACISCentralSiteProfileForm>(f =>
                {
                    Find<TabControl>(f, "ctrlTab").SelectedIndex = 1;
                    Select(Find<ListView>(f, "lvwAvailableBatch"), "Invoices");
                    // Opens ACISCentralSiteModuleAssignmentForm modally; the next step runs in its
                    // loop, and its OK returns control to this step.
                    Find<Button>(f, "cmdOverride").PerformClick();
                })
                .Then<ACISCentralSiteModuleAssignmentForm>(f =>
                {
                    Find<RadioButton>(f, "optOverrideRouting").Checked = true;
                    Find<RadioButton>(f, "optErrorSite").Checked = true;
                    Find<Button>(f, "cmdOK").PerformClick();
                })
                .Then<ACISCentralSiteProfileForm>(f => Find<Button>(f, "cmdOK").PerformClick()))
            {
                Admin.ShowCentralSiteProfileDialog(true);
            }
            // Expected: a single overriding batch class, Invoices (id 1), with RescanLocation 2
            // after the optErrorSite choice and five module rows for it under profile 3.
            Assert.Equal("1|2|5", Query("SELECT BatchClassID, RescanLocation, (SELECT COUNT(*) FROM AcisProfileModule m WHERE m.ProfileID = 3 AND m.BatchClassID = 1) AS Modules " +
                "FROM AcisProfileBatchClass WHERE ProfileID = 3", "BatchClassID", "RescanLocation", "Modules"));
        }

        [Fact]
        public void AlternateSitesAreDeletedButNotAddedWithoutTheEnterpriseLicence()
        {
            // Two alternate central sites, one of which the step deletes.
            Sql("INSERT INTO AcisCentralSite VALUES ('{44444444-4444-4444-4444-444444444444}', 'West', 'http://west.example/acis', 0)," +
                "('{55555555-5555-5555-5555-555555555555}', 'East', 'http://east.example/acis', 0)");
            using (new Script().Then<CentralSiteManagerForm>(f =>
            {
                // Without the Enterprise licence, New only shows the message checked below and
                // adds nothing.
                Find<Button>(f, "newButton").PerformClick();
                Select(Find<ListView>(f, "centralSitesListView"), "East");
                Find<Button>(f, "deleteButton").PerformClick();
                Find<Button>(f, "okButton").PerformClick();
            }))
            {
                // The modal call returns OK, and the assertion runs inside the using, before
                // Dispose checks the step.
                Assert.Equal((int)DialogResult.OK, Admin.ShowCentralSiteManagerDialog());
            }
            Assert.Equal("Alternate central sites require the Enterprise license.", Boxes.Messages[0]);
            // East was deleted and nothing was added, so only West remains.
            Assert.Equal("West", Query("SELECT SiteName FROM AcisCentralSite", "SiteName"));
        }
    }

    public class ProfileManagerTests : AcisAdminTest
    {
        [Fact]
        public void OnlyLicensedSitesTakeLicencesAndTheServerHoldsNone()
        {
            Sql("INSERT INTO AcisProfileFeatureLicense VALUES (10, 5, 'Validation Station', 1)");
            AddSite("Boston", 2, true);
            AddSite("Denver", 2, false);
            AddSite("Austin", 10, true);
            AcisProfileManager oManager = new AcisProfileManager();
            ArrayList oSites = new ArrayList(oManager.GetSites());   // Austin, Boston, Denver
            // Lower-case name: the lookup is expected to ignore case.
            IAcisSiteProfile oBranch = oManager.GetProfileByName("branch");
            // -1 means enough licences: Denver holds none, so moving it to Branch needs none.
            Assert.Equal(-1, oManager.CheckForSufficientLicensing(new ArrayList { oSites[2] }, oBranch));
            // Licensed Boston would need Branch's feature 5, which the server cannot supply, so
            // the call returns that feature's id.
            Assert.Equal(5, oManager.CheckForSufficientLicensing(new ArrayList { oSites[1] }, oBranch));
            // The NODOCS system profile needs no feature licence, so even licensed Boston fits.
            Assert.Equal(-1, oManager.CheckForSufficientLicensing(new ArrayList { oSites[1] }, oManager.GetSystemProfile(ProfileEnum.PROFILE_NODOCS)));
            // The licence server holds none, so Austin's one use leaves 0 − 1 = −1.
            Assert.Equal(-1, oManager.GetLicenseRemainingCountByID(5));   // Austin takes one
            // This shortfall is in remote-site licences, reported as id 36, whose name the last
            // assertion checks.
            Assert.Equal(36, oManager.CheckForSufficientACISRemoteSiteLicensing(null, 1));
            Assert.Equal("Validation Station", oManager.GetSystemLicenseName(5));
            Assert.Equal("ACLIC_ACIS_REMOTE_SITE", oManager.GetSystemLicenseName(36));
        }

        [Fact]
        public void AProfileIsStoredWholeAndItsSitesGoToTheDefaultProfileWhenItIsRemoved()
        {
            AddSite("Boston", 10, false);
            AcisProfileManager oManager = new AcisProfileManager();
            // A copy of Branch under a new name, so AddProfile inserts a profile rather than
            // changing Branch.
            AcisSiteProfile oProfile = new AcisSiteProfile((AcisSiteProfile)oManager.GetProfileByName("Branch")) { Name = "Copy" };
            // The first batch class the manager lists, Invoices, becomes the profile's only batch
            // class.
            oProfile.AddBatchClass(new AcisProfileBatchClass((ACBatchClass)new ArrayList(oManager.GetACBatchClassList())[0], oProfile));
            AcisProfileBatchClass oBatchClass = (AcisProfileBatchClass)new ArrayList(oProfile.BatchClassList)[0];
            // Fills the class's overridable module list, from which the next two lines fetch
            // verify.exe by its file name.
            oBatchClass.InitOverriddenModuleList();
            oBatchClass.GetOverriddenModuleByID("verify.exe").Location = ACIProcessLocationEnum.ACIProcessLocationUser;
            oBatchClass.GetOverriddenModuleByID("verify.exe").SiteGUID = SiteGuid("Boston");
            oProfile.AddFeatureLicense(new AcisProfileFeatureLicense(5, "Validation Station", 2));
            // Two priorities with an empty GUID; when read back, the first is expected to carry
            // priority 2.
            oProfile.AddSitePriority(1, Guid.Empty);
            oProfile.AddSitePriority(2, Guid.Empty);
            oProfile.PollingSetting.RSAPollingStart = new DateTime(2026, 12, 1, 6, 0, 0);
            // Stores the profile together with its batch class, module override, licence,
            // priorities and polling start, each read back below.
            oManager.AddProfile(oProfile);

            AcisSiteProfile oStored = (AcisSiteProfile)oManager.GetProfileByName("Copy");
            AcisProfileBatchClass oStoredClass = (AcisProfileBatchClass)new ArrayList(oStored.BatchClassList)[0];
            Assert.Equal("Invoices", oStoredClass.BatchClassName);
            Assert.True(oStored.IsBatchRoutingOverridden(1));
            Assert.Equal(5, oStoredClass.ModuleList().Count);
            // The verify.exe override to Boston makes Copy the only profile routing to Boston.
            Assert.Equal(new[] { "Copy" }, oManager.GetProfilesWithBatchRoutingsToSite(SiteGuid("Boston")));
            Assert.Equal("Validation Station", oStored.GetLicenseNameByID(5));
            Assert.Equal(2, ((ISitePriority)new ArrayList(oStored.SitePriorityList)[0]).Priority);
            Assert.Equal(new DateTime(2026, 12, 1, 6, 0, 0), oStored.PollingSetting.RSAPollingStart);

            // Boston was in Branch; removing Branch is expected to move it to 'Default Remote
            // Site'.
            oManager.RemoveProfile("Branch");
            Assert.Equal("Boston|Default Remote Site", Query("SELECT SiteName, Name FROM AcisRemoteSite JOIN AcisProfile USING (ProfileID)", "SiteName", "Name"));
        }
    }
}
