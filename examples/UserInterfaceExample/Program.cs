// Example program for part 041: opens one of its forms as that form's callers do and prints
// what the form gave back.
//   about | splash | help | wait | media | spinner
using System;
using System.Threading;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;

namespace Galtarix.UserInterface.Example
{
    /// <summary>
    /// Each case builds one form as its callers do, waits for it to close, and prints what the form
    /// left behind; an empty or unknown argument prints the usage line.
    /// </summary>
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            switch (args.Length > 0 ? args[0] : "")
            {
                case "about":
                    // The using block disposes the about box after ShowDialog returns, and the
                    // printed value is the DialogResult it closed with.
                    using (AboutBoxForm oAbout = new AboutBoxForm(56256))
                        Console.WriteLine("about box closed: " + oAbout.ShowDialog());
                    break;
                case "splash":
                    // As 009 and 062: shown and left to close itself.
                    SplashForm frmSplash = new SplashForm();
                    DateTime dtmStart = DateTime.Now;
                    frmSplash.Show();
                    // Show is modeless, and no Application.Run is active, so this loop is the only
                    // message pump: DoEvents every 20 ms lets the splash form handle its own
                    // messages until it hides itself.
                    while (frmSplash.Visible)
                    {
                        Application.DoEvents();
                        Thread.Sleep(20);
                    }
                    Console.WriteLine("splash closed itself after {0:0.0} s", (DateTime.Now - dtmStart).TotalSeconds);
                    break;
                case "help":
                    HelpForm frmHelp = new HelpForm(56263) { Text = "Press F1 or Help" };
                    Button cmdHelp = new Button { Text = "Help", Left = 10, Top = 10 };
                    cmdHelp.Click += delegate { frmHelp.ShowHelp(); };
                    Button cmdClose = new Button { Text = "Close", Left = 100, Top = 10 };
                    cmdClose.Click += delegate { frmHelp.Close(); };
                    frmHelp.Controls.Add(cmdHelp);
                    frmHelp.Controls.Add(cmdClose);
                    // Application.Run returns only once the help form closes, through the Close
                    // button or otherwise; afterwards the entries of KChmHlpClass.Asked are
                    // printed, comma-separated.
                    Application.Run(frmHelp);
                    Console.WriteLine("help asked: " + string.Join(", ", Galtarix.KHelpFinder.KChmHlpClass.Asked));
                    break;
                case "wait":
                    // As 046's StatsData.DeleteThrough: count, then work through with progress and cancel.
                    bool bCancel = false;
                    int nDone = 0;
                    using (WaitForm frmWait = new WaitForm())
                    {
                        frmWait.ShowTiming = true;
                        // The cancel handler and the work delegate share bCancel, so cancelling
                        // stops the loop at its next check.
                        frmWait.CancelEvent += delegate { bCancel = true; };
                        frmWait.MaxValue = 100;
                        frmWait.ShowDialog(null, delegate
                        {
                            // Progress goes 1 through 100, one step per 100 ms, so an uncancelled
                            // run takes about ten seconds and prints "done at 100".
                            while (!bCancel && nDone < 100)
                            {
                                Thread.Sleep(100);
                                frmWait.OnUpdateProgress(++nDone);
                            }
                        });
                        Console.WriteLine("{0} at {1} of 100 after {2}", bCancel ? "cancelled" : "done", nDone, frmWait.ElapsedTime);
                    }
                    break;
                // The same form is shown again each time it returns Retry, printing the entered
                // volume and CD drives each time. Any other result leaves the loop, and the form
                // is disposed.
                case "media":
                    // As 046's PromptToInstall: Retry until the user cancels.
                    using (InsertInstallMediaForm frmInsert = new InsertInstallMediaForm("Insert Disc", "Insert the installation disc, or name the folder that holds the installation files, then choose Retry."))
                        while (DialogResult.Retry == frmInsert.ShowDialog())
                            Console.WriteLine("look in '{0}' and CD drives [{1}]", frmInsert.NewVolume, string.Join(", ", frmInsert.GetCDDrives()));
                    break;
                case "spinner":
                    Form frm = new Form { Text = "Poll every", Width = 240, Height = 120 };
                    // The spinner accepts only numbers from 1 to 99 and starts at 15.
                    NumericUpDownWithSelect upd = new NumericUpDownWithSelect { NumericOnly = true, Minimum = 1, Maximum = 99, Value = 15, Left = 10, Top = 10 };
                    frm.Controls.Add(new TextBox { Left = 10, Top = 40 });
                    frm.Controls.Add(upd);
                    Button cmdOK = new Button { Text = "OK", Left = 140, Top = 40 };
                    cmdOK.Click += delegate { frm.Close(); };
                    frm.Controls.Add(cmdOK);
                    Application.Run(frm);
                    // Prints the value the spinner held when the form closed.
                    Console.WriteLine("value " + upd.Value);
                    break;
                default:
                    Console.WriteLine("usage: Galtarix.UserInterface.Example about|splash|help|wait|media|spinner");
                    break;
            }
        }
    }
}
