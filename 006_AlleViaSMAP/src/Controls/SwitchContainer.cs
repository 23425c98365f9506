/*
 * Shows one child control at a time, docked to fill, and hides the one shown before it through
 * SetVisible. Adding a child, removing the selected child, the two selection properties and the
 * attached I_Switch all lead to OnControlChanged. That method forwards the choice to the switch
 * when SynchronizeSwitch is on, and raises ControlChanged. Selection by name only works after
 * EndInit has filled the name table.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Security.Permissions;
using System.Windows.Forms;

namespace AlleVia.SMAP.Controls
{
	/// <summary>
	/// Summary description for SwitchContainer.
	/// </summary>
	public class SwitchContainer : AlleVia.SMAP.Controls.Visibility.ContainerControl, ISupportInitialize
	{
		private System.ComponentModel.IContainer components;

		protected Control selCtr = null;
		protected I_Switch sw = null;
		/// <summary>
		/// Maps a control's Name to the control; it is rebuilt only in EndInit, so children added
		/// later can't be selected by name.
		/// </summary>
		protected Hashtable ctrNames = new Hashtable();
		/// <summary>
		/// Position of selCtr in Controls, or -1 when nothing is selected; OnControlRemoved uses it
		/// to pick a neighbour.
		/// </summary>
		protected int selCtrIdx = -1;
		protected bool mSynchronizeSwitch = true;

		public SwitchContainer()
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
			this.Size = new System.Drawing.Size(248, 272);
		}
		#endregion

		public event EventHandler ControlChanged;

		protected override void OnControlAdded(ControlEventArgs e)
		{
			base.OnControlAdded (e);
			if ( sw != null )
				sw.AddControl ( e.Control );
			// Each newly added child becomes the selected one, so after setup the last child added
			// is the one shown.
			OnControlChanged ( e.Control );
		}

		protected override void OnControlRemoved(ControlEventArgs e)
		{
			base.OnControlRemoved (e);
			if ( sw != null )
				sw.RemoveControl ( e.Control );
			if ( selCtr == e.Control )
			{
				// The child that slid into the removed slot is shown, or the one before it if the
				// last was removed. Example: with three children and index 2 removed, Count
				// becomes 2, so idx drops to 1.
				int idx = this.selCtrIdx;
				if ( idx >= Controls.Count )
					idx--;
				if ( idx >= 0 )
					OnControlChanged ( Controls[idx] );
				else
				{
					selCtr = null;
					selCtrIdx = -1;
				}
			}
			else
				selCtrIdx = Controls.IndexOf ( selCtr );
		}

		public Control SelectedControl
		{
			get
			{
				return selCtr;
			}
			set
			{
				// Null or non-child values are ignored without error.
				if ( (value != null)  &&  Controls.Contains ( value ) )
					OnControlChanged ( value );
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public string SelectedControlName
		{
			get
			{
				if ( selCtr == null )
					return "";
				return selCtr.Name;
			}
			set
			{
				if ( (value != null)  &&  ctrNames.Contains (value) )
					OnControlChanged ((Control)ctrNames[value]);
			}
		}

		[DefaultValue(true)]
		public bool SynchronizeSwitch
		{
			get
			{
				return mSynchronizeSwitch;
			}
			set
			{
				mSynchronizeSwitch = value;
			}
		}

		public void BeginInit()
		{
			ctrNames.Clear ();
		}


		public void EndInit()
		{
			foreach ( Control c in Controls )
			{
				ctrNames[c.Name] = c;
			}
		}

		[DefaultValue(typeof(I_Switch), null)]
		public I_Switch Switch
		{
			get
			{
				return sw;
			}
			set
			{
				if ( sw != null )
				{
					// The old switch is detached and reset before the new one is set up.
					sw.ControlChanged -= new ControlChangedEventHandler ( OnControlChanged );
					sw.Init ();
				}
				if ( value != null )
				{
					value.Init ();
					// Children are passed on in order only until the first advanced scroll bar;
					// that child and all after it are skipped.
					foreach ( Control c in Controls )
					{
						if ( c is DevComponents.DotNetBar.VScrollBarAdv )
							break;
						if ( c is DevComponents.DotNetBar.ScrollBar.HScrollBarAdv )
							break;
						value.AddControl ( c );
					}
					// The new switch starts on the current selection, which may be null.
					value.SwitchTo ( selCtr );
				}
				sw = value;
				if ( sw != null )
					sw.ControlChanged += new ControlChangedEventHandler ( OnControlChanged );
			}
		}

		public override void ManageVisibility ()
		{
		}

		/// <summary>
		/// Returns ctr or its nearest ancestor that sits directly inside a SwitchContainer, or null
		/// if there is none.
		/// </summary>
		public static Control FindSwitchedControl ( Control ctr )
		{
			while ( ctr != null )
			{
				if ( ctr.Parent is SwitchContainer )
					return ctr;
				ctr = ctr.Parent;
			}
			return null;
		}
		
		protected virtual void OnControlChanged ( Control ctr )
		{
			// The switch is told before the equality check, so it hears of the selection even when
			// nothing changes here.
			if ( ( sw != null )  &&  mSynchronizeSwitch )
				sw.SwitchTo ( ctr );
			if ( selCtr == ctr )
				return;
			if ( selCtr != null )
				SetVisible ( selCtr, false );
			selCtr = ctr;
			selCtrIdx = Controls.IndexOf ( ctr );
			ctr.Dock = DockStyle.Fill;
			SetVisible ( ctr, true );

			if ( ControlChanged != null )
				ControlChanged ( this, new System.EventArgs () );
		}
	
		protected static void SetVisible ( Control ctr, bool visible )
		{
			// Manageable controls go through their own Visible so that they raise VisibleChanging;
			// other controls use plain Control.Visible.
			I_VisibilityManageable vm = ctr as I_VisibilityManageable;
			if ( vm != null )
				vm.Visible = visible;
			else
				ctr.Visible = visible;
		}
	}
}
