/*
 * Provides a panel that visibility managers can dock, show and collapse like the other Visibility
 * wrappers. Changing Dock raises a cancellable DockChanging first. Setting Visible to a different
 * value raises VisibleChanging before applying it, and DockChanged and VisibleChanged follow the
 * base handling. ManageVisibility hides the panel once every child is hidden, and subclasses may
 * override it. MinSize is scaled with the second pair of screen ratio functions.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Controls.Visibility
{
	public class ContainerControl : AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC, I_VisibilityManageable
	{
		
		private System.ComponentModel.IContainer components;
		protected System.Drawing.Size minSz = new Size(25, 25);

		public ContainerControl()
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
			this.Name = "VisibilityContainer";
			this.Size = new System.Drawing.Size(208, 216);
		}
		#endregion

		public override DockStyle Dock {
			get { return base.Dock; }
			set {
				DockEventArgs de = new DockEventArgs(value, false);
				if (DockChanging != null) DockChanging(this, de);
				// Cancellation by a DockChanging handler keeps the old Dock value.
				if (!de.Cancel) base.Dock = value;
			}
		}

		/// <summary>
		/// Because this hides Control.Visible, VisibleChanging fires only for callers using a
		/// ContainerControl reference.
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

		/// <summary>
		/// Virtual so that derived panels can apply their own rule. By default, one visible child
		/// keeps the panel unchanged, and no children means it is hidden.
		/// </summary>
		public virtual void ManageVisibility()
		{
			foreach (Control ctrl in this.Controls)
			{
				if (ctrl.Visible) return;
			}
			Visible = false;
		}

		public Size MinSize 
		{ 
			get { return minSz; }
			// This uses GetScreenRatioX2 and GetScreenRatioY2 rather than the ratios the other
			// wrappers use. The stored value is already scaled when read back.
			set { minSz = new Size(System.Convert.ToInt32(value.Width * AlleVia.SMAP.Base.Utils.GetScreenRatioX2()), System.Convert.ToInt32(value.Height * AlleVia.SMAP.Base.Utils.GetScreenRatioY2())); }
		}

		#endregion
	}
}
