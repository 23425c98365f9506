/*
 * Provides a label item that applies the default theme setting, clears its shortcuts on text
 * change under the hook, and visits only itself.
 */
using System.ComponentModel;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{
	[Description("Label item class")]
	[ToolboxItem(false)]
	public class LabelItemC : LabelItem, IVisitable
	{
		public LabelItemC()
		{
			ThemeAware = Defaults.DotNetBar_ThemeAware;
			// Shortcuts are cleared when the text changes while the item is visible and
			// Defaults.UseHook is on, unless DoNotDisableShortcutWhenHooked is true.
			TextChanged += (s, e) => { if (!DoNotDisableShortcutWhenHooked && Visible && Defaults.UseHook) { Shortcuts.Clear(); } };

		}

		[Browsable(true), Category("Design"), Description(""), DefaultValue(false)]
		public bool DoNotDisableShortcutWhenHooked { get; set; }

		/// <summary>
		/// The assigned value is ignored; the setter always applies Defaults.DotNetBar_ThemeAware.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new bool ThemeAware
		{
			get { return base.ThemeAware; }
			set { base.ThemeAware = Defaults.DotNetBar_ThemeAware; }
		}

		/// <summary>
		/// Repeats the default constructor's setup, so both creation paths get the same theme and
		/// shortcut handling.
		/// </summary>
		public LabelItemC(string ItemName,string ItemText):base(ItemName,ItemText)
		{
			ThemeAware = Defaults.DotNetBar_ThemeAware;
			TextChanged += (s, e) => { if (!DoNotDisableShortcutWhenHooked && Visible && Defaults.UseHook) { Shortcuts.Clear(); } };
		}

		public virtual void Accept(IVisitor Visitor)
		{
			Visitor.GetVisitorForType<LabelItemC>().Visit(this);
		}
	}
}
