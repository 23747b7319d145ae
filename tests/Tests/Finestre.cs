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

        // The text box on the same row as the label.
        public static TextBox Accanto(Form form, string label)
        {
            Label l = Control<Label>(form, label);
            return form.Controls.OfType<TextBox>().Single(t => Math.Abs(t.Top - l.Top) <= 8);
        }

        // Clicks the button and gives back the texts of the message boxes it opened, each closed
        // with its default button; any other window it opens is handed to "dialogo", or else
        // closed and given back by its title.
        public static List<string> Clicca(Form form, string button, Action<Form> dialogo = null)
        {
            var messaggi = new List<string>();
            var viste = Application.OpenForms.Cast<Form>().ToList();
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (Form aperta in Application.OpenForms.Cast<Form>().Where(f => f.Visible && !viste.Contains(f)).ToList())
                {
                    viste.Add(aperta);
                    if (aperta.GetType().Name == "MessageBoxForm")
                    {
                        messaggi.Add((string)aperta.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(aperta));
                        aperta.Close();
                    }
                    else if (dialogo != null)
                    {
                        timer.Stop();
                        dialogo(aperta);
                        timer.Start();
                    }
                    else
                    {
                        messaggi.Add(aperta.Text);
                        aperta.Close();
                    }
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
