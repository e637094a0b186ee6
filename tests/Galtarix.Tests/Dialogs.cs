using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;

namespace Galtarix.Tests
{
    /// <summary>
    /// Closes the message boxes that the code under test shows, and keeps their texts, so that a
    /// modal dialog does not stop a test (C# twin of Galtarix.VbTests.Dialogs).
    /// </summary>
    public sealed class Dialogs : IDisposable
    {
        public readonly List<string> Messages = new List<string>();
        /// <summary>The buttons (by their text) to answer the next message boxes with, in order; then they are closed.</summary>
        public readonly Queue<DialogResult> Answers = new Queue<DialogResult>();
        private readonly Timer m_timer = new Timer { Interval = 50 };

        public Dialogs()
        {
            m_timer.Tick += CloseMessageBoxes;
            m_timer.Start();
        }

        private void CloseMessageBoxes(object sender, EventArgs e)
        {
            foreach (Form f in Application.OpenForms)
            {
                if (f.GetType().Name == "MessageBoxForm")
                {
                    Messages.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                    DialogResult eAnswer = Answers.Count > 0 ? Answers.Dequeue() : DialogResult.None;
                    Button oAnswer = null;
                    foreach (Control c in f.Controls)
                        if (c is Button && eAnswer != DialogResult.None && c.Text.Replace("&", "") == eAnswer.ToString())
                            oAnswer = (Button)c;
                    if (oAnswer != null)
                        oAnswer.PerformClick();
                    else
                        f.Close();
                    break;
                }
            }
        }

        public static T Find<T>(Control owner, string name) where T : Control
        {
            return (T)owner.Controls.Find(name, true)[0];
        }

        public void Dispose()
        {
            m_timer.Dispose();
        }
    }
}
