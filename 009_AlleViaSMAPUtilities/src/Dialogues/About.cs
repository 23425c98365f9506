/*
 * Builds a fixed-size About window in its constructor: a label lists the product, version,
 * company, products, web address and e-mail; a top strip shows the logo; an OK button closes it.
 */
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Dialogues
{
    /// <summary>
    /// The About dialog: a coloured strip with the logo, then product, versions, company,
    /// licensed products, web site and e-mail address.
    /// </summary>
    public class About : Form
    {
        public static readonly Color STRIP_COLOR_DARK_BLUE = Color.FromArgb(0, 32, 96);

        public About(string productName, string version, string company, string products, Image logo, string settingsVersion,
                     Color stripColor, string creditText, Image secondLogo, string url, string email, Color textColor, Image background)
        {
            Text = productName;
            StartPosition = FormStartPosition.CenterParent;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ClientSize = new Size(440, 260);
            BackgroundImage = background;

            // Each value is on its own CRLF-separated line, and the settings version goes in
            // brackets after the version, so version "2.1" with settingsVersion "7" gives the line
            // "2.1 (7)".
            Label info = new Label
            {
                Dock = DockStyle.Fill,
                Padding = new Padding(10),
                Text = productName + "\r\n" + version + " (" + settingsVersion + ")\r\n" + company + "\r\n" + products + "\r\n" + url + "\r\n" + email
            };
            Panel strip = new Panel { Dock = DockStyle.Top, Height = 60, BackColor = stripColor, ForeColor = textColor };
            strip.Controls.Add(new PictureBox { Image = logo, Dock = DockStyle.Left, Width = 120, SizeMode = PictureBoxSizeMode.Zoom });
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            // Docking lays out the children from the last one added back to the first. The OK
            // button and the strip therefore claim their edges first, and the Fill label, added
            // first, gets only the space left between them.
            Controls.Add(info);
            Controls.Add(strip);
            Controls.Add(ok);
            AcceptButton = ok;
        }
    }
}
