/*
 * Shows the annotation picture for a part type in a small tool window that is hidden rather than
 * closed, so the same instance can be shown again.
 */
using System.ComponentModel;
using System.Windows.Forms;

using Microsoft.VisualBasic.CompilerServices;


using Microsoft.VisualBasic;
namespace AlleVia.SMAP.PartEditor
{
	[DesignerGenerated()]public partial class HelpForm : Common.UserInterfaces.Controls.FormC
	{
	
		
		public HelpForm()
		{
			InitializeComponent();
		}
		
		
		public void LoadPicture(string partType, string defaultResourceName, string desc)
		{
			// For partType "12" this names T12.png in the Annotations subfolder of
			// Settings.StandardFolder.
			string f = SMAP.Base.FileServer.BuildPath(SMAP.Base.FileServer.BuildPath(SMAP.Base.Settings.StandardFolder, "Annotations"), "T" + partType + ".png");
			if (SMAP.Base.FileServer.FileExists(f))
			{
				pbox.Image = System.Drawing.Image.FromFile(f);
				pbox.BackColor = System.Drawing.Color.White;
			}
			else if ((Strings.Len(defaultResourceName) > 0))
			{
				pbox.Image = ((Strings.Len(defaultResourceName) == 0) ? (System.Drawing.Image)null : (System.Drawing.Image)(SMAP.Properties.Resources.ResourceManager.GetObject(defaultResourceName)));
				// The light yellow background marks a fallback resource image or no image, against
				// white for an annotation file.
				pbox.BackColor = System.Drawing.Color.LightYellow;
			}
			else
			{
				pbox.Image = null;
				pbox.BackColor = System.Drawing.Color.LightYellow;
			}
			
			// For example, desc "Pipe" with partType "12" gives the caption "Pipe (12)".
			if ((Strings.Len(partType) == 0))
				Text = desc;
			else
				Text = desc + " (" + partType + ")";
			
			resize();
		}

		protected override void OnClosing(CancelEventArgs e)
		{
			base.OnClosing(e);
			e.Cancel = true;			// Cancel the Close action.
			Hide();					// Just hide the form.
		}

		private void resize()
		{
			// pbox uses AutoSize, so its size follows the loaded image; the ribbon height is added
			// because the picture sits below the ribbon.
			Width = (int)(pbox.Width + 10);
			Height = (int)(pbox.Height + this.RibbonMainC1.Height + 6);
		}
		
	}
}
