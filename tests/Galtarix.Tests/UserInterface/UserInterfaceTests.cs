/*
 * Tests of the shared dialogs and controls, run on the test thread: modal dialogs are worked
 * either by a Windows Forms timer or by the work delegate that ShowDialog runs, and protected
 * handlers are reached through small subclasses. Controls are found by name with Dialogs.Find, and
 * results are read after each dialog closes.
 */
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.KHelpFinder;
using Xunit;

namespace Galtarix.Tests.UserInterface
{
    public class WaitFormTests
    {
        [Fact]
        public void ShowDialog_RunsTheWorkWhileOpen_ThenClosesAndKeepsItsTime()
        {
            // ShowDialog with a work delegate shows the form, runs the work while it is open, then
            // closes it with OK.
            using (WaitForm frm = new WaitForm())
            {
                // bCancelShown starts true, so a false result proves the delegate really read the
                // button.
                bool bOpen = false, bCancelShown = true;
                DialogResult eResult = frm.ShowDialog(null, delegate
                {
                    Thread.Sleep(300);
                    bOpen = frm.Visible;
                    bCancelShown = Dialogs.Find<Button>(frm, "cmdCancel").Visible;
                });
                Assert.Equal(DialogResult.OK, eResult);
                Assert.True(bOpen);
                Assert.False(bCancelShown);   // nobody listens to CancelEvent (046's report run)
                Assert.False(frm.Visible);
                // ElapsedTime covers at least the 300 ms the work slept.
                Assert.True(frm.ElapsedTime >= TimeSpan.FromMilliseconds(300));
            }
        }

        [Fact]
        public void OnUpdateProgress_FromTheWorker_MovesTheBar_UpToMaxValue_OnEachRun()
        {
            // As 046's StatsData.DeleteThrough: the same dialog runs two pieces of work.
            using (WaitForm frm = new WaitForm())
            {
                ProgressBar prg = Dialogs.Find<ProgressBar>(frm, "prgProgress");
                // MaxValue 10 bounds the bar: the second run asks for 15 and the bar stops at 10,
                // and the same form serves both runs.
                frm.MaxValue = 10;
                frm.ShowDialog(null, delegate { frm.OnUpdateProgress(4); });
                Assert.Equal(4, prg.Value);
                frm.ShowDialog(null, delegate { frm.OnUpdateProgress(15); });
                Assert.Equal(10, prg.Value);
            }
        }

        [Fact]
        public void Cancel_RaisesCancelEvent_AndTheDialogClosesWhenTheWorkStops()
        {
            using (WaitForm frm = new WaitForm())
            using (System.Windows.Forms.Timer tmr = new System.Windows.Forms.Timer { Interval = 300 })
            {
                bool bCancel = false;
                frm.CancelEvent += delegate { bCancel = true; };
                // The tick runs inside the modal loop, so it can click Cancel while ShowDialog
                // blocks; it stops the timer first so it clicks only once.
                tmr.Tick += delegate { tmr.Stop(); Dialogs.Find<Button>(frm, "cmdCancel").PerformClick(); };
                tmr.Start();
                DateTime dtmEnd = DateTime.Now.AddSeconds(10);
                DialogResult eResult = frm.ShowDialog(null, delegate
                {
                    // The work ends once CancelEvent has set the flag, or after 10 s so a missing
                    // event cannot hang the test; the dialog closes only when the work stops.
                    while (!bCancel && DateTime.Now < dtmEnd)
                        Thread.Sleep(20);
                });
                Assert.True(bCancel);
                Assert.Equal(DialogResult.Cancel, eResult);
            }
        }
    }

    public class HelpFormTests
    {
        private class F1Form : HelpForm
        {
            public F1Form(int nHelpId) : base(nHelpId) { }

            /// <summary>
            /// Calls the protected key handler so F1 can be pressed without real input; true means
            /// the form handled it.
            /// </summary>
            public bool PressF1()
            {
                Message msg = new Message();
                return ProcessCmdKey(ref msg, Keys.F1);
            }
        }

        [Fact]
        public void ShowHelp_AndF1_OpenTheFormsTopic_InTheProgramsHelpFile()
        {
            // Asked is static, so it is cleared to hold only this test's requests.
            KChmHlpClass.Asked.Clear();
            using (new Dialogs())
            using (F1Form frm = new F1Form(56263))
            {
                frm.ShowHelp();
                Assert.True(frm.PressF1());
            }
            // The test host has no entry assembly: the form's own assembly stands for it.
            Assembly oEntry = typeof(F1Form).Assembly;
            // Both ShowHelp and F1 must ask for the topic after '#' in a .chm file beside the
            // assembly and named after it: for /bin/Tests.dll the request is /bin/Tests.chm#56263.
            string strTopic = Path.Combine(Path.GetDirectoryName(oEntry.Location), oEntry.GetName().Name + ".chm") + "#56263";
            Assert.Equal(new[] { strTopic, strTopic }, KChmHlpClass.Asked);
        }
    }

    public class AboutAndSplashTests
    {
        [Fact]
        public void Splash_ClosesItself_UnlessAutoCloseIsOff()
        {
            // 009 and 062 show it and leave it; 046 turns auto close off and hides it itself.
            using (SplashForm frmAuto = new SplashForm())
            using (SplashForm frmKept = new SplashForm())
            {
                frmKept.EnableAutoClose = false;
                frmAuto.Show();
                frmKept.Show();
                DateTime dtmEnd = DateTime.Now.AddSeconds(10);
                // Messages are pumped so the auto-closing splash can act; the loop gives up after
                // 10 s.
                while (frmAuto.Visible && DateTime.Now < dtmEnd)
                {
                    Application.DoEvents();
                    Thread.Sleep(20);
                }
                Assert.False(frmAuto.Visible);
                Assert.True(frmKept.Visible);
                // The kept splash is hidden here because nothing else closes it.
                frmKept.Hide();
            }
        }
    }

    public class InsertInstallMediaFormTests
    {
        [Fact]
        public void Retry_GivesBackTheLocationTheUserNamed()
        {
            // As 046's PromptToInstall.
            using (InsertInstallMediaForm frm = new InsertInstallMediaForm("Insert Disc", "Insert the disc."))
            using (System.Windows.Forms.Timer tmr = new System.Windows.Forms.Timer { Interval = 200 })
            {
                tmr.Tick += delegate
                {
                    tmr.Stop();
                    // The tick runs inside the modal loop: it types a location and presses Retry,
                    // which closes the dialog with Retry.
                    Dialogs.Find<TextBox>(frm, "txtVolume").Text = "/media/install";
                    Dialogs.Find<Button>(frm, "cmdRetry").PerformClick();
                };
                tmr.Start();
                Assert.Equal(DialogResult.Retry, frm.ShowDialog());
                Assert.Equal("/media/install", frm.NewVolume);
            }
        }
    }

    public class NumericUpDownWithSelectTests
    {
        private class Spinner : NumericUpDownWithSelect
        {
            /// <summary>
            /// Feeds one character to the protected key-press handler; Handled true means the
            /// character was refused.
            /// </summary>
            public bool Press(char c)
            {
                KeyPressEventArgs e = new KeyPressEventArgs(c);
                OnTextBoxKeyPress(this, e);
                return e.Handled;
            }
        }

        [Fact]
        public void NumericOnly_TakesDigitsAndEditingKeysOnly()
        {
            using (Spinner upd = new Spinner())
            {
                // With NumericOnly off, the default, even '-' passes.
                Assert.False(upd.Press('-'));
                upd.NumericOnly = true;   // as 001's polling intervals
                Assert.True(upd.Press('-'));
                Assert.True(upd.Press('.'));
                Assert.False(upd.Press('7'));
                Assert.False(upd.Press('\b'));
            }
        }

        [Fact]
        public void Entering_SelectsTheWholeValue()
        {
            using (Form frm = new Form())
            {
                TextBox txtOther = new TextBox();
                NumericUpDownWithSelect upd = new NumericUpDownWithSelect { Maximum = 99, Value = 15 };
                frm.Controls.Add(txtOther);
                frm.Controls.Add(upd);
                frm.Show();
                // Focus goes to the other box first so that moving to the spinner is a real entry;
                // DoEvents lets the focus messages run before the selection is read.
                txtOther.Focus();
                upd.Focus();
                Application.DoEvents();
                TextBox txtValue = null;
                // The spinner's editable box is one of its child controls; the last TextBox found
                // is used.
                foreach (Control c in upd.Controls)
                    if (c is TextBox) txtValue = (TextBox)c;
                Assert.Equal("15", txtValue.SelectedText);
                frm.Close();
            }
        }
    }
}
