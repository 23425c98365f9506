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
        public static List<string> On<T>(Action<T> user, Action showDialog, Func<T, bool> which = null) where T : Form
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
                        box.AcceptButton.PerformClick();
                    }
                };
                t.Tick += (s, e) =>
                {
                    T f = Application.OpenForms.OfType<T>().FirstOrDefault(x => x.Visible && (which == null || which(x)));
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

        /// <summary>
        /// In Mono's file dialog, once it shows: each text in turn is typed as the file name and Open pressed (a folder
        /// opens, a file is chosen). Gives the names the dialog lists then, while it is still open.
        /// </summary>
        public static List<string> File(Action showDialog, params string[] typed)
        {
            var listed = new List<string>();
            On<Form>(f =>
            {
                object d = Field(f, "owner");
                foreach (string text in typed)
                {
                    ((ComboBox)Field(d, "fileNameComboBox")).Text = text;
                    ((Button)Field(d, "openSaveButton")).PerformClick();
                    // The dialog lists a folder's files from a thread of its own.
                    var view = (ListView)Field(d, "mwfFileView");
                    for (int i = 0; i < 40 && f.Visible && view.Items.Count == 0; i++)
                    {
                        Application.DoEvents();
                        System.Threading.Thread.Sleep(50);
                    }
                    if (f.Visible)
                        listed = view.Items.Cast<ListViewItem>().Select(i => i.Text).ToList();
                }
            }, showDialog, f => f.GetType().Name == "DialogForm");
            return listed;
        }

        private static object Field(object o, string name)
        {
            for (Type t = o.GetType(); ; t = t.BaseType)
            {
                FieldInfo fi = t.GetField(name, BindingFlags.Instance | BindingFlags.NonPublic);
                if (fi != null)
                    return fi.GetValue(o);
            }
        }

        public static TC Find<TC>(Control c, string name) where TC : Control => (TC)c.Controls.Find(name, true).Single();
    }
}
