/*
 * Provides a DevComponents integer input that forces the default form font and theme setting,
 * carries its own tooltip text with a change event, and visits only itself.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using DevComponents.Editors;

namespace AlleVia.Common.UserInterfaces.Controls
{
	[Description("General IntegerInput for forms")]
	[ToolboxItem(true)]
	public class IntegerInputC : IntegerInput, IVisitable, IWithToolTip
	{
		private string _tooltip;
		public IntegerInputC()
		{
			if (Font.Name != Defaults.Style_FormFontName)
			{
				Font = new System.Drawing.Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
			}

			ToolTipC = "";
			ThemeAware = Defaults.DotNetBar_ThemeAware;
		}

		/// <summary>
		/// The assigned value is ignored; the setter always applies Defaults.DotNetBar_ThemeAware.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new bool ThemeAware
		{
			get { return base.ThemeAware; }
			set { base.ThemeAware = Defaults.DotNetBar_ThemeAware; }
		}

		[Description("Tool tip text has been changed")]
		public event EventHandler ToolTipCChanged;

		protected virtual void OnToolTipCChanged(EventArgs e)
		{
			if (ToolTipCChanged != null)
			{
				ToolTipCChanged(this, e);
			}
		}
		[Category("Appearance")]
		[DefaultValue("")]
		[Description("Tooltip text to show")]
		public string ToolTipC
		{
			get { return _tooltip; }
			set
			{
				// Null is stored as "", so ToolTipC never returns null. The change test uses the
				// raw assigned value, so assigning null over an empty tooltip still raises
				// ToolTipCChanged.
				bool ch = _tooltip != value;
				_tooltip = value;
				if (_tooltip == null)
				{
					_tooltip = "";
				}
				if (ch)
				{
					OnToolTipCChanged(EventArgs.Empty);
				}
			}
		}
		/// <summary>
		/// The setter keeps every attribute of the given font except its name, which is always
		/// Defaults.Style_FormFontName.
		/// </summary>
		[Browsable(false)]
		public new Font Font
		{
			get { return base.Font; }
			set { base.Font = new System.Drawing.Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
		}

		public virtual void Accept(IVisitor Visitor)
		{
			Visitor.GetVisitorForType<IntegerInputC>().Visit(this);
		}
	}
}
