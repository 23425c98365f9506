/*
 * Shows a borderless, screen-centred start-up window sized to its background bitmap, with the
 * title in a label at its top-left corner.
 */
using System.Drawing;
using System.Windows.Forms;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Utilities
{
    /// <summary>
    /// The start-up picture with the program's title, shown while the program starts.
    /// </summary>
    public class SplashScreen : Form
    {
        public SplashScreen(Bitmap background, string title, BRANDING_TYPE branding)
        {
            FormBorderStyle = FormBorderStyle.None;
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
            BackgroundImage = background;
            // Matching the client area to the bitmap shows the picture once, uncropped and
            // untiled; a null background throws here.
            ClientSize = background.Size;
            Text = title;
            Controls.Add(new Label { Text = title, AutoSize = true, BackColor = Color.Transparent, Location = new Point(20, 20) });
        }
    }
}
