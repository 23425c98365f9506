using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.SMAP.Controls.Visibility
{
	/// <summary>
	/// Summary description for GroupBox.
	/// </summary>
	public class GroupBox: AlleVia.Common.UserInterfaces.Controls.GroupBoxC, I_VisibilityManageable
	{
		private System.ComponentModel.IContainer components;

		protected Size minSz = new Size ( 25, 25 );

		public GroupBox()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Name = "GroupBox";
			this.Size = new System.Drawing.Size(212, 216);
		}
		#endregion
		#region standardised VisibilityManageable code for implementation of the interface

		public override DockStyle Dock
		{
			get
			{
				return base.Dock;
			}
			// DockChanging runs before the change and any handler may cancel it. DockChanged
			// follows only through OnDockChanged once the base has applied the value.
			set
			{
				DockEventArgs ea = new DockEventArgs ( value, false );
				if ( this.DockChanging != null )
					DockChanging ( this, ea );
				if ( !ea.Cancel )
					base.Dock = value;
			}
		}

		/// <summary>
		/// This hides Control.Visible rather than overriding it, so VisibleChanging is raised only
		/// through this type or an I_VisibilityManageable reference. It fires only on a real change
		/// and before it, so handlers still read the old value.
		/// </summary>
		public bool Visible
		{
			get
			{
				return base.Visible;
			}
			set
			{
				if ( base.Visible != value )
				{
					if ( VisibleChanging != null )
						VisibleChanging ( this, new System.EventArgs () );
				}
				base.Visible = value;
			}
		}

		/// <summary>
		/// This event hides the inherited VisibleChanged. It is raised from OnVisibleChanged after
		/// the base handling, alongside the inherited one.
		/// </summary>
		public event System.EventHandler VisibleChanged;
		public event System.EventHandler VisibleChanging;
		public event System.EventHandler DockChanged;
		public event AlleVia.SMAP.Controls.DockChangingEventHandler DockChanging;

		protected override void OnVisibleChanged(EventArgs e)
		{
			base.OnVisibleChanged (e);
			if ( VisibleChanged != null )
				this.VisibleChanged ( this, e );
		}

		protected override void OnDockChanged(EventArgs e)
		{
			base.OnDockChanged (e);
			if ( DockChanged != null )
				DockChanged ( this, e );
		}

		/// <summary>
		/// Hides the box when no child is visible, including when it has no children. It never
		/// shows the box again itself.
		/// </summary>
		public void ManageVisibility()
		{
			foreach ( Control ctr in this.Controls )
				if ( ctr.Visible )
					return;
			this.Visible = false;
		}

		/// <summary>
		/// The minimum size, which should be applied to the instance
		/// </summary>
		/// <remarks>
		/// Expects the minimum size valid for a screen resolution of 1024x1280
		/// The size will automatically be corrected with the ratios,
		/// if the current resolution doesn't match 1024x1280
		/// </remarks>
		public Size MinSize
		{
			get
			{
				return minSz;
			}
			// Each assignment is scaled by the screen ratios, and the getter returns the scaled
			// value, so MinSize = MinSize scales twice. Convert.ToInt32 rounds halves to even:
			// width 10 at ratio 1.25 gives 12.5, stored as 12. The default 25 x 25 is not scaled.
			set
			{
				minSz = new Size ( Convert.ToInt32 ( value.Width * AlleVia.SMAP.Base.Utils.GetScreenRatioX () ),
					Convert.ToInt32 ( value.Height * AlleVia.SMAP.Base.Utils.GetScreenRatioY () ) );
			}
		}

		#endregion
		#region ensures visiblity

		/// <summary>
		/// This runs before the child changes, so sender still reports its old state. A hidden box
		/// shows itself when a child is about to appear and stays hidden otherwise.
		/// </summary>
		protected void ctr_VisibleChanging ( object sender, System.EventArgs e )
		{
			if ( !this.Visible )
				this.Visible = !((I_VisibilityManageable)sender).Visible;
		}

		protected void ctr_VisibleChanged ( object sender, System.EventArgs e )
		{
			this.ManageVisibility ();
		}

		protected override void OnControlAdded(ControlEventArgs e)
		{
			// VisibleChanged is attached through the Control reference, so it is the inherited
			// event, which fires for every child type.
			e.Control.VisibleChanged += new System.EventHandler ( this.ctr_VisibleChanged );
			try
			{
				I_VisibilityManageable I_vm = e.Control as I_VisibilityManageable;
				if ( I_vm != null )
					I_vm.VisibleChanging += 
						new System.EventHandler ( this.ctr_VisibleChanging );
			}
			catch ( Exception )
			{
			}
		}

		protected override void OnControlRemoved(ControlEventArgs e)
		{
			// Detaches the same handlers so a removed child no longer drives this box's
			// visibility.
			e.Control.VisibleChanged -= new System.EventHandler ( this.ctr_VisibleChanged );
			try
			{
				I_VisibilityManageable I_vm = e.Control as I_VisibilityManageable;
				if ( I_vm != null )
					I_vm.VisibleChanging -= 
						new System.EventHandler ( this.ctr_VisibleChanging );
			}
			catch ( Exception )
			{
			}
		}

		#endregion

	}
	/// <summary>
	/// Summary description for TabControl.
	/// </summary>
	public class TabControl: AlleVia.SMAP.Controls.WinWrap.TabControlDevComp, I_VisibilityManageable
	{
		private System.ComponentModel.IContainer components;

		protected Size minSz = new Size ( 25, 25 );

		public TabControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion
		#region standardised VisibilityManageable code for implementation of the interface

		public override DockStyle Dock
		{
			get
			{
				return base.Dock;
			}
			set
			{
				DockEventArgs ea = new DockEventArgs ( value, false );
				if ( this.DockChanging != null )
					DockChanging ( this, ea );
				if ( !ea.Cancel )
					base.Dock = value;
			}
		}

		public bool Visible
		{
			get
			{
				return base.Visible;
			}
			set
			{
				if ( base.Visible != value )
				{
					if ( VisibleChanging != null )
						VisibleChanging ( this, new System.EventArgs () );
				}
				base.Visible = value;
			}
		}

		public event System.EventHandler VisibleChanged;
		public event System.EventHandler VisibleChanging;
		public event System.EventHandler DockChanged;
		public event AlleVia.SMAP.Controls.DockChangingEventHandler DockChanging;

		protected override void OnVisibleChanged(EventArgs e)
		{
			base.OnVisibleChanged (e);
			if ( VisibleChanged != null )
				this.VisibleChanged ( this, e );
		}

		protected override void OnDockChanged(EventArgs e)
		{
			base.OnDockChanged (e);
			if ( DockChanged != null )
				DockChanged ( this, e );
		}

		/// <summary>
		/// A tab control never hides itself, even when empty.
		/// </summary>
		public void ManageVisibility()
		{
		}

		/// <summary>
		/// The minimum size, which should be applied to the instance
		/// </summary>
		/// <remarks>
		/// Expects the minimum size valid for a screen resolution of 1024x1280
		/// The size will automatically be corrected with the ratios,
		/// if the current resolution doesn't match 1024x1280
		/// </remarks>
		public Size MinSize
		{
			get
			{
				return minSz;
			}
			set
			{
				minSz = new Size ( Convert.ToInt32 ( value.Width * AlleVia.SMAP.Base.Utils.GetScreenRatioX () ),
					Convert.ToInt32 ( value.Height * AlleVia.SMAP.Base.Utils.GetScreenRatioY () ) );
			}
		}

		#endregion
	}

	/// <summary>
	/// Summary description for UserControl.
	/// </summary>
	public class UserControl: AlleVia.Common.UserInterfaces.Controls.ControlC, I_VisibilityManageable
	{
		private System.ComponentModel.IContainer components;

		protected Size minSz = new Size ( 25, 25 );


		public UserControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Name = "UserControl";
		}
		#endregion
		#region standardised VisibilityManageable code for implementation of the interface

		public override DockStyle Dock
		{
			get
			{
				return base.Dock;
			}
			set
			{
				DockEventArgs ea = new DockEventArgs ( value, false );
				if ( this.DockChanging != null )
					DockChanging ( this, ea );
				if ( !ea.Cancel )
					base.Dock = value;
			}
		}

		public bool Visible
		{
			get
			{
				return base.Visible;
			}
			set
			{
				if ( base.Visible != value )
				{
					if ( VisibleChanging != null )
						VisibleChanging ( this, new System.EventArgs () );
				}
				base.Visible = value;
			}
		}

		public event System.EventHandler VisibleChanged;
		public event System.EventHandler VisibleChanging;
		public event System.EventHandler DockChanged;
		public event AlleVia.SMAP.Controls.DockChangingEventHandler DockChanging;

		protected override void OnVisibleChanged(EventArgs e)
		{
			base.OnVisibleChanged (e);
			if ( VisibleChanged != null )
				this.VisibleChanged ( this, e );
		}

		protected override void OnDockChanged(EventArgs e)
		{
			base.OnDockChanged (e);
			if ( DockChanged != null )
				DockChanged ( this, e );
		}

		/// <summary>
		/// Same rule as GroupBox: hides when no child is visible and never shows itself again.
		/// </summary>
		public void ManageVisibility()
		{
			foreach ( Control ctr in this.Controls )
				if ( ctr.Visible )
					return;
			this.Visible = false;
		}

		/// <summary>
		/// The minimum size, which should be applied to the instance
		/// </summary>
		/// <remarks>
		/// Expects the minimum size valid for a screen resolution of 1024x1280
		/// The size will automatically be corrected with the ratios,
		/// if the current resolution doesn't match 1024x1280
		/// </remarks>
		public Size MinSize
		{
			get
			{
				return minSz;
			}
			// Scaled on every assignment, as in GroupBox.
			set
			{
				minSz = new Size ( Convert.ToInt32 ( value.Width * AlleVia.SMAP.Base.Utils.GetScreenRatioX () ),
					Convert.ToInt32 ( value.Height * AlleVia.SMAP.Base.Utils.GetScreenRatioY () ) );
			}
		}
		#endregion



	}
}
