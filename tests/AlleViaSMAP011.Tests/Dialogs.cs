using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace AlleVia.SMAP.Tests
{
    /// <summary>Runs an action on the dialog of type T once it shows, as a user would; message boxes on the way are answered with their default and their texts kept.</summary>
    internal static class Dialogs
    {
        public static List<string> On<T>(Action<T> user, Action showDialog) where T : Form
        {
            var said = new List<string>();
            bool done = false;
            // Two timers: the boxes are answered also while the user's action waits on one.
            using (Timer boxes = new Timer { Interval = 50 })
            using (Timer t = new Timer { Interval = 50 })
            {
                boxes.Tick += (s, e) =>
                {
                    foreach (Form box in Application.OpenForms.Cast<Form>().Where(x => x.Modal && x.GetType().Name == "MessageBoxForm").ToList())
                    {
                        said.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(box));
                        box.Close();
                    }
                };
                t.Tick += (s, e) =>
                {
                    T f = Application.OpenForms.OfType<T>().FirstOrDefault(x => x.Visible);
                    if (done || f == null)
                        return;
                    done = true;
                    try { user(f); }
                    finally { if (f.Visible) f.Close(); }
                };
                boxes.Start();
                t.Start();
                showDialog();
            }
            return said;
        }

        public static TC Find<TC>(Control c, string name) where TC : Control => (TC)c.Controls.Find(name, true).Single();
    }
}
