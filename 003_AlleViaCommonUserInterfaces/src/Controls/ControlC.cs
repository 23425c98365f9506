using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.ScrollBar;

namespace AlleVia.Common.UserInterfaces.Controls
{
	/// <summary>
	/// Base class for custom controls
	/// </summary>
	[ToolboxItem(false)]
	[Description("Base class for custom controls")]
	public class ControlC : UserControl, IVisitable
	{
		protected internal LangRes langRes1;
		private List<Command> _commands;
		private IContainer components;

		/// <summary>
		/// Worth some explanation here. `CurrentScaleFactor` defaults to 1x1 which is the safest value for it to have. Form and Control manipulations might occur before Autoscale steps in and If the current Autoscale setting causes initial scaling to the control, the value here is never used. However, this is important when the current Autoscale setting does not cause initial scaling to the form.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)]
		public SizeF CurrentScaleFactor = new SizeF(1, 1);

		public ControlC()
			: base()
		{
			// InitializeComponent creates langRes1, so it must run first; the two lines below then
			// replace the "Form" control class it set with an empty one.
			InitializeComponent();
			langRes1.ControlClass = "";
			langRes1.Namespace = "";
			// The Font setter always swaps in Defaults.Style_FormFontName while keeping size,
			// style, unit and charset, so a new font is built only when the name differs.
			if (Font.Name != Defaults.Style_FormFontName)
				Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
			// Both setters ignore the value given and store the Defaults values, so these lines
			// simply apply the defaults.
			AutoScaleDimensions = Defaults.AutoscaleDimensions;
			AutoScaleMode = Defaults.Autoscale;
		}

		#region Drag, Touch Scroll Fix
		public override bool AutoScroll
		{
			get
			{
				return base.AutoScroll;
			}
			set
			{
				// Double buffering is switched on and off together with scrolling.
				DoubleBuffered = value;
				base.AutoScroll = value;
			}
		}
		protected override void OnResize(EventArgs eventargs)
		{
			// The whole surface is invalidated before the base runs, so areas revealed by a resize
			// or scroll are repainted.
			Invalidate();
			base.OnResize(eventargs);
		}
		protected override void OnScroll(ScrollEventArgs se)
		{
			Invalidate();
			base.OnScroll(se);
		}
		#endregion
		#region Auto-Scaling

		protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
		{
			base.ScaleControl(factor, specified);
			// We should store the autoscale factor because the autoscalefactor is always trying to actively respond
			// This activity is annoying and prevents us from using the original size and padding
			// The following code is one possible solution.
			CurrentScaleFactor = AutoScaleFactor;
		}

		/// <summary>
		/// Scales coordinates based on current scale factor.  Adjusts to DPI of current device.
		/// </summary>
		/// <param name="X">Original X coordinate.</param>
		/// <param name="Y">Original Y coordinate.</param>
		/// <returns>A Size structure based on original devolopment coordinates and current scale factor.</returns>
		protected Size ScaledSize(int X, int Y)
		{
			// Math.Round rounds halves to even by default: with a factor of 1.5, 10 becomes 15 and
			// 7 (10.5) becomes 10.
			return new Size(
				(int)Math.Round(X * CurrentScaleFactor.Width),
				(int)Math.Round(Y * CurrentScaleFactor.Height));
		}

		/// <summary>
		/// Generate an equal padding adjusted for current device DPI.
		/// </summary>
		/// <param name="All">All directions.</param>
		/// <returns>Adjusted padding based on original all directions, horiz and vert values and scale factor.</returns>
		protected Padding ScaledPadding(int All)
		{
			// Left and right use the width factor and top and bottom use the height factor, so the
			// padding stays uneven under non-square scaling.
			return new Padding(
				(int)Math.Round(All * CurrentScaleFactor.Width),
				(int)Math.Round(All * CurrentScaleFactor.Height),
				(int)Math.Round(All * CurrentScaleFactor.Width),
				(int)Math.Round(All * CurrentScaleFactor.Height));
		}

		/// <summary>
		/// Adjust padding structure for current DPI of running system.
		/// </summary>
		/// <param name="Left">Left padding.</param>
		/// <param name="Top">Top padding.</param>
		/// <param name="Right">Right padding.</param>
		/// <param name="Bottom">Bottom padding.</param>
		/// <returns>Resulting Padding structure calculated for scaled sizes.</returns>
		protected Padding ScaledPadding(int Left, int Top, int Right, int Bottom)
		{
			return new Padding(
				(int)Math.Round(Left * CurrentScaleFactor.Width),
				(int)Math.Round(Top * CurrentScaleFactor.Height),
				(int)Math.Round(Right * CurrentScaleFactor.Width),
				(int)Math.Round(Bottom * CurrentScaleFactor.Height));
		}

		#endregion Auto-Scaling

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			// Tooltips only work when the control is hosted on a FormC, because that form owns
			// ttToolTip.
			FormC Form = FindForm() as FormC;
			if (Form == null)
				return;
			IWithToolTip Tooltip = GetChildAtPoint(e.Location) as IWithToolTip;
			if (Tooltip != null)
			{
				// A tooltip is shown only for a visible child with non-blank text, and only while
				// none is already showing.
				if (!string.IsNullOrWhiteSpace(Tooltip.ToolTipC) && (Tooltip as Control).Visible && !Form.ttToolTip.IsTooltipVisible)
				{
					Form.ttToolTip.CheckTooltipPosition = false;
					Form.ttToolTip.PositionBelowControl = false;
					Form.ttToolTip.ShowTooltip(Tooltip as Control);
				}
			}
			else if (Form.ttToolTip.IsTooltipVisible)
				Form.ttToolTip.HideTooltip();
		}

		
		public virtual void Localize(ILRS Lrs)
		{
			// InitializeComponent leaves CallInEndInit false; it is switched on here before
			// EndInit is called again.
			langRes1.CallInEndInit = true;
			langRes1.EndInit();
		}

		#region Overriden Properties

		/// <summary>
		/// Gets or sets information about the Font being used using new Font type
		/// </summary>
		[Browsable(false)]
		public new Font Font
		{
			get
			{
				return base.Font;
			}
			set
			{
				// A null value throws here, because its members are read to build the replacement
				// font.
				base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont);
			}
		}

		/// <summary>
		/// Gets or sets the scale mode with windows constant. This will always DPI and will not be changed.
		/// </summary>
		/// <remarks>
		/// We can obtain target device DPI or the mathematical calculations required for scalings. In addition, it is a more natural way
		/// of thinking when working with controls instead of forms. But similar approach can be achieved by using Dpi
		/// as well.
		/// Font: Similar font approach in general context with FontScaleFactor
		/// Dpi: Calculates scale factor based on the primary monitor - attached monitor(s) are ignored
		/// System: Calculates scale factor based on the screen on which the application was launched - considers multiple monitors
		///		Similar approach in general context with MonitorScaleFactor
		/// </remarks>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never), DefaultValue(AutoScaleMode.Dpi)]
		public new AutoScaleMode AutoScaleMode
		{
			get
			{
				return base.AutoScaleMode;
			}
			set
			{
				// SAME TREATMENT AS THE FORM, WITH ANY CHANGES, AVOID USE OF THE DESIGNER, THIS IS THE SAFEST.
				base.AutoScaleMode = Defaults.Autoscale;
			}
		}

		/// <summary>
		/// The base X and Y dimensions when AutoScaleMode is set to <see cref="AutoScaleMode.Font"/>.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)]
		public new SizeF AutoScaleDimensions
		{
			get
			{
				return base.AutoScaleDimensions;
			}
			set
			{
				// For Form AND Control
				base.AutoScaleDimensions = Defaults.AutoscaleDimensions;
			}
		}

		#endregion Overriden Properties

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public List<Command> Commands
		{
			get
			{
				// The getter never returns null. Assigning null makes the next read create a fresh
				// empty list.
				if (_commands == null)
					_commands = new List<Command>();
				return _commands;
			}
			set { _commands = value; }
		}

		#region Visitor Stuff

		/// <summary>
		/// Accept a visitor.
		/// </summary>
		/// <param name="Visitor">Visitor to accept.</param>
		public virtual void Accept(IVisitor Visitor)
		{
			// The visit order is this control first, then its LangRes, then each direct child.
			Visitor.GetVisitorForType<ControlC>().Visit(this);
			Visitor.GetVisitorForType<LangRes>().Visit(langRes1);
			foreach(Control item in Controls)
			{
				// Skip these for now because they are problematic.
				if (item is VScrollBarAdv ||
					item is HScrollBarAdv ||
					item.GetType().Name == "Control") // This one has to be skipped for the visitors to work correctly, IDK about the compiler generated ones
					continue;

				// IVisitable children recurse through their own Accept, and all other controls get
				// the plain Control visitor.
				IVisitable Visitable = item as IVisitable;
				if (Visitable == null)
					Visitor.GetVisitorForType<Control>().Visit(item);
				else
					Visitable.Accept(Visitor);
			}
		}

		#endregion Visitor Stuff

		#region Delegates & Events

		protected virtual void SafeCall(Action Work)
		{
			try
			{
				// Every exception is swallowed. It is reported only when Defaults.Stalker is set
				// and is otherwise dropped.
				Work();
			}
			catch (Exception ex)
			{
				Defaults.Stalker?.AssertFail("SafeCall exception caught", ex);
			}
		}

		#endregion Delegates and Events

		#region Dispose

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				// components owns langRes1, so langRes1 is disposed along with it.
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion Dispose

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
			langRes1 = new LangRes(components);
			((System.ComponentModel.ISupportInitialize)(langRes1)).BeginInit();
			SuspendLayout();
			// 
			// langRes1
			// 
			langRes1.CallInEndInit = false;
			langRes1.ControlClass = "Form";
			langRes1.Namespace = "";
			langRes1.Parent = this;
			this.BackColor = System.Drawing.Color.Transparent;
			langRes1.SetLRSable(this, LRSOption.Deep);
			Name = "ControlC";
			((System.ComponentModel.ISupportInitialize)(langRes1)).EndInit();
			ResumeLayout(false);
		}

		#endregion
	}
}
