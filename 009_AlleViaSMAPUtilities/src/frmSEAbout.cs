using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.SMAP.Utilities
{
    /// <summary>
    /// The About dialog of the SE branding: the product name only. Without an owner it is
    /// centred on the screen.
    /// </summary>
    public class frmSEAbout : Form
    {
        public frmSEAbout(bool bNoOwner, string productName)
        {
            Text = productName;
            StartPosition = bNoOwner ? FormStartPosition.CenterScreen : FormStartPosition.CenterParent;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ClientSize = new Size(360, 120);
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(new Label { Text = productName, Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter });
            Controls.Add(ok);
            AcceptButton = ok;
        }
    }
}
