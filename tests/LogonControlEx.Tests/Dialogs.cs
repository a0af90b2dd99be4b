using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

// The dialogs and the backend's store folder are shared by the whole process: one test at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace LogonControlEx.Tests
{
    // Answers the modal dialogs that open on this thread while it lives: a timer on the test thread
    // ticks inside their message loop and hands each form to the answer each time it is shown.
    internal sealed class Dialogs : IDisposable
    {
        private readonly Timer timer = new Timer { Interval = 100 };
        public readonly List<string> Seen = new List<string>();

        public Dialogs(Action<Form> answer)
        {
            var answered = new HashSet<Form>();
            timer.Tick += (s, e) =>
            {
                List<Form> open = Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList();
                answered.RemoveWhere(f => !open.Contains(f));
                foreach (Form form in open.Where(answered.Add).ToList())
                {
                    Seen.Add(form.GetType().Name + ": " + Texts(form));
                    if (Seen.Count > 10) form.Close(); else answer(form); // a dialog that keeps coming back fails the test
                }
            };
            timer.Start();
        }

        // The texts of a form and its controls; a message box keeps its text in a field of its own.
        public static string Texts(Control control)
        {
            var box = control.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
            return control.Text + " " + (box != null ? box.GetValue(control) + " " : "") + string.Join(" ", control.Controls.Cast<Control>().Select(Texts));
        }

        public static void Set(Form form, string name, string text)
        {
            form.Controls.Find(name, true)[0].Text = text;
        }

        public static void Click(Form form, string name)
        {
            ((Button)form.Controls.Find(name, true)[0]).PerformClick();
        }

        public void Dispose()
        {
            timer.Dispose();
        }
    }
}
