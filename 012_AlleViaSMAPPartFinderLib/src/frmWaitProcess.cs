/*
 * Builds the layout in code: a 360 by 64 tool window that has no control box or taskbar button,
 * stays on top, opens centred on its parent and is titled with PFCore.AppName. The icon slot
 * starts hidden, so the message fills the whole width until pcbIcon is shown.
 */
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>A small window with an icon and a message, shown while a long task runs.</summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public class frmWaitProcess : Form
	{
		internal PictureBox pcbIcon;
		internal Label lblMessage;

		public frmWaitProcess()
		{
			pcbIcon = new PictureBox { Dock = DockStyle.Left, Width = 48, SizeMode = PictureBoxSizeMode.CenterImage, Visible = false };
			lblMessage = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft };
			// Order matters for docking. The Fill label is added first, so the icon is docked
			// afterwards and takes the left 48 pixels, and the label keeps the rest.
			Controls.Add(lblMessage);
			Controls.Add(pcbIcon);
			FormBorderStyle = FormBorderStyle.FixedToolWindow;
			ControlBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(360, 64);
			TopMost = true;
			Text = PFCore.AppName;
		}
	}
}
