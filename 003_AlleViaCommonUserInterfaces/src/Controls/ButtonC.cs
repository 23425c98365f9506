/*
 * A DevComponents button that copies its style, colour table and font family from Defaults when it
 * is built, and carries a localization option and a tooltip string that raises ToolTipCChanged
 * when it changes. A visitor sees only the button itself.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{
	/// <summary>
	/// Button for forms with the shared style, font and tooltip handling.
	/// </summary>
	[ToolboxItem(true)]
	[Description("General button for forms")]
	public class ButtonC : ButtonX, IVisitable, IWithToolTip
	{
		private string _tooltip;

		public ButtonC()
		{
			// These are copied once here, so changing Defaults later does not restyle buttons that
			// already exist.
			Style = Defaults.DotNetBar_Button_Style;
			ColorTable = Defaults.DotNetBar_Button_ColorTable;
			if (Font.Name != Defaults.Style_FormFontName)
			{
				base.Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
			}
			LRSable = LRSOption.Localizable;
			// This goes through the setter, so _tooltip holds an empty string rather than null
			// from construction on.
			ToolTipC = "";
		}

		[Description("Indicates, how the object should or shouldnot be localized"), Category("Behavior"), DefaultValue(LRSOption.Localizable), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public LRSOption LRSable { get; set; }

		[Description("Tool tip text has been changed")]
		public event EventHandler ToolTipCChanged;

		protected virtual void OnToolTipCChanged(EventArgs e)
		{
			ToolTipCChanged?.Invoke(this, e);
		}

		[Category("Appearance"), DefaultValue(""), Description("Tooltip text to show")]
		public string ToolTipC
		{
			get { return _tooltip; }
			set
			{
				bool changed = _tooltip != value;
				// Null is stored as an empty string, so the getter never returns null.
				_tooltip = value ?? "";
				if (changed) OnToolTipCChanged(EventArgs.Empty);
			}
		}

		[Browsable(false)]
		public new Font Font
		{
			get { return base.Font; }
			// Same rule as the constructor: size and style are kept and the family is forced to
			// the shared one.
			set { base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
		}

		/// <summary>
		/// A derived button can override this to visit itself under its own type.
		/// </summary>
		public virtual void Accept(IVisitor Visitor)
		{
			Visitor.GetVisitorForType<ButtonC>().Visit(this);
		}
	}
}
