/*
 * Provides a transparent, auto-sized label in the OfficeMobile2014 style that forces the default
 * form font. It is localizable by default, takes no tab stop, and recalculates its layout when
 * shown.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{
	[Description("General label for forms")]
	[ToolboxItem(true)]
	public class LabelC : LabelX, IVisitable
	{
		public LabelC()
		{
			BackColor = System.Drawing.Color.Transparent;
			Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
			AutoSize = true;
			if (Font.Name != Defaults.Style_FormFontName)
			{
				Font = new System.Drawing.Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
			}
			LRSable = LRSOption.Localizable;
			TabStop = false;
			VisibleChanged += LabelC_VisibleChanged;
		}

		/// <summary>
		/// RecalcLayout runs only when the label becomes visible, not when it is hidden.
		/// </summary>
		private void LabelC_VisibleChanged(object sender, EventArgs e)
		{
			if (Visible)
			{
				RecalcLayout();
			}
		}

		/// <summary>
		/// The setter keeps every attribute of the given font except its name, which is always
		/// Defaults.Style_FormFontName.
		/// </summary>
		[Browsable(false)]
		public new Font Font { get { return base.Font; } set { base.Font = new System.Drawing.Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); } }

		/// <summary>
		/// The constructor sets Localizable, matching DefaultValue, so the designer writes this
		/// property only when it is changed.
		/// </summary>
		[Description("Indicates, how the object should or shouldnot be localized"), Category("Behavior"), DefaultValue(LRSOption.Localizable), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public LRSOption LRSable { get; set; }

		/// <summary>
		/// AutoSize is shown in the designer with a default of true, matching the constructor, so
		/// only a false value is serialized.
		/// </summary>
		[Browsable(true),DefaultValue(true),DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), EditorBrowsable(EditorBrowsableState.Always)]
		public override bool AutoSize { get => base.AutoSize; set => base.AutoSize = value; }

		public virtual void Accept(IVisitor Visitor)
		{
			Visitor.GetVisitorForType<LabelC>().Visit(this);
		}
	}
}
