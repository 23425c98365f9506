/*
 * Adapts the bookmark control to I_VisibilityManageable so that a visibility manager can drive it.
 * A new Dock value is first offered to DockChanging handlers, which can cancel it. VisibleChanging
 * fires only on a real change, and VisibleChanged and DockChanged are relayed after the base
 * handlers run. ManageVisibility hides the control once no child is visible, and MinSize stores a
 * size scaled by the screen ratio.
 */
using System.Windows.Forms;
using System.Drawing;

namespace AlleVia.SMAP.Controls.Visibility
{
	public class CatBookmarks : AlleVia.SMAP.Controls.catBookmark, I_VisibilityManageable
	{
		
		private System.ComponentModel.IContainer components;
		protected System.Drawing.Size minSz = new Size(25, 25);


		public CatBookmarks()
		{
			InitializeComponent();
		}
		protected override void Dispose(bool disposing)
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}


		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion

		public override DockStyle Dock {
			get { return base.Dock; }
			set {
				DockEventArgs de = new DockEventArgs(value, false);
				if (DockChanging != null) DockChanging(this, de);
				// If a handler sets Cancel, the base Dock keeps its old value.
				if (!de.Cancel) base.Dock = value;
			}
		}

		/// <summary>
		/// Declared with new, so only code holding a CatBookmarks reference raises VisibleChanging.
		/// Setting Visible through a Control reference skips it.
		/// </summary>
		new public bool Visible
		{
			get { return base.Visible; }
			set
			{
				if (base.Visible != value)
				{
					if (VisibleChanging != null) VisibleChanging(this, new System.EventArgs());
				}
				base.Visible = value;
			}
		}

		public event System.EventHandler VisibleChanged;
		public event System.EventHandler VisibleChanging;
		public event System.EventHandler DockChanged;
		public event DockChangingEventHandler DockChanging;


		protected override void OnVisibleChanged(System.EventArgs e)
		{
			base.OnVisibleChanged(e);
			if (VisibleChanged != null) VisibleChanged(this, e);
		}

		protected override void OnDockChanged(System.EventArgs e)
		{
			base.OnDockChanged(e);
			if (DockChanged != null) DockChanged(this, e);
		}


		#region I_VisibilityManageable 成员

		public void ManageVisibility()
		{
			foreach (Control ctrl in this.Controls)
			{
				// One visible child keeps the control as it is. With no children, the loop ends at
				// once and the control is hidden.
				if (ctrl.Visible) return;
			}
			Visible = false;
		}

		public Size MinSize 
		{ 
			get { return minSz; }
			// The getter returns the scaled size. With an X ratio of 1.25, a width of 40 is stored
			// as 50. The initial 25x25 is never scaled.
			set { minSz = new Size(System.Convert.ToInt32(value.Width * AlleVia.SMAP.Base.Utils.GetScreenRatioX()), System.Convert.ToInt32(value.Height * AlleVia.SMAP.Base.Utils.GetScreenRatioY())); }
		}

		#endregion
	}
}
