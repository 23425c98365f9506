using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace AlleVia.SMAP.Utilities.Tests
{
    /// <summary>
    /// Runs an action that shows modal windows, and closes each window it opens, as a user
    /// would, returning what each one said (a message box's text, else its controls' texts).
    /// </summary>
    internal static class Dialogs
    {
        public static List<string> Answer(Action action)
        {
            List<string> texts = new List<string>();
            using (Timer t = new Timer { Interval = 50 })
            {
                t.Tick += (s, e) =>
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                    {
                        FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
                        texts.Add(text != null ? (string)text.GetValue(f) : string.Join("\n", All(f).Select(c => c.Text)));
                        f.Close();
                    }
                };
                t.Start();
                action();
            }
            return texts;
        }

        private static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));
    }
}
