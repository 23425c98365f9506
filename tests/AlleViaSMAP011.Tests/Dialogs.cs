using System;
using System.Linq;
using System.Windows.Forms;

namespace AlleVia.SMAP.Tests
{
    /// <summary>Runs an action on the first modal dialog of type T once it shows, as a user would.</summary>
    internal static class Dialogs
    {
        public static void On<T>(Action<T> user, Action showDialog) where T : Form
        {
            bool done = false;
            using (Timer t = new Timer { Interval = 50 })
            {
                t.Tick += (s, e) =>
                {
                    T f = Application.OpenForms.OfType<T>().FirstOrDefault(x => x.Visible);
                    if (done || f == null)
                        return;
                    done = true;
                    try { user(f); }
                    finally { if (f.Visible) f.Close(); }
                };
                t.Start();
                showDialog();
            }
        }

        public static TC Find<TC>(Control c, string name) where TC : Control => (TC)c.Controls.Find(name, true).Single();
    }
}
