using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace Tests
{
    // Drives a window as a user does: clicks its buttons, reads and closes the message boxes they
    // open, and reads what the Office stand-in writes on the console.
    static class Finestre
    {
        public static T Control<T>(Control parent, string text) where T : Control
        {
            return parent.Controls.OfType<T>().First(c => c.Text == text);
        }

        // Clicks the button and gives back the texts of the message boxes it opened, each closed
        // with its default button.
        public static List<string> Clicca(Form form, string button)
        {
            var messaggi = new List<string>();
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
                {
                    messaggi.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box));
                    box.Close();
                }
            };
            timer.Start();
            try
            {
                Control<Button>(form, button).PerformClick();
            }
            finally
            {
                timer.Dispose();
            }
            return messaggi;
        }

        public static string Console(Action action)
        {
            TextWriter before = System.Console.Out;
            var output = new StringWriter();
            System.Console.SetOut(output);
            try
            {
                action();
            }
            finally
            {
                System.Console.SetOut(before);
            }
            return output.ToString();
        }
    }
}
