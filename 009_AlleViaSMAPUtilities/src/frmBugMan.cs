using System;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.SMAP.Utilities
{
    /// <summary>
    /// The bug-report dialog: the program, its version and the full text of the exception.
    /// </summary>
    public class frmBugMan : Form
    {
        public frmBugMan(Exception ex, string appName, string version)
        {
            Text = appName + " " + version;
            StartPosition = FormStartPosition.CenterScreen;
            Size = new Size(600, 400);
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, Text = ex.ToString() });
            Controls.Add(ok);
            AcceptButton = ok;
        }
    }
}
