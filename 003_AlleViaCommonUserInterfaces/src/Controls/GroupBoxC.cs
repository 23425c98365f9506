/*
 * Provides a group box with a transparent background, black text and the default form font. It
 * shows the owning form's tooltip for child controls under the mouse, and passes visitors on to
 * its children.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Controls
{
	[Description("Group box containing other controls")]
	[ToolboxItem(true)]
	public class GroupBoxC : GroupBox, IVisitable
	{
		public GroupBoxC()
		{
			BackColor = System.Drawing.Color.Transparent;
			ForeColor = System.Drawing.Color.Black;
			// The font is replaced only when its name differs from Defaults.Style_FormFontName;
			// size, style, unit and GDI settings are kept.
			if (Font.Name != Defaults.Style_FormFontName)
			{
				base.Font = new System.Drawing.Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
			}
		}

		/// <summary>
		/// The setter keeps every attribute of the given font except its name, which is always
		/// Defaults.Style_FormFontName.
		/// </summary>
		[Browsable(false)]
		public new Font Font { get { return base.Font; } set { base.Font = new System.Drawing.Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); } }

		/// <summary>
		/// Tooltips work only when the box sits on a FormC. A visible IWithToolTip child with a
		/// non-blank ToolTipC gets the form's tooltip if none is showing; moving over any other
		/// point hides a visible tooltip.
		/// </summary>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			FormC frm = FindForm() as FormC;
			if (frm == null)
			{
				return;
			}
			IWithToolTip tt = GetChildAtPoint(e.Location) as IWithToolTip;
			if (tt != null)
			{
				if (!string.IsNullOrWhiteSpace(tt.ToolTipC) && (tt as Control).Visible && !frm.ttToolTip.IsTooltipVisible)
				{
					frm.ttToolTip.CheckTooltipPosition = false;
					frm.ttToolTip.PositionBelowControl = false;
					frm.ttToolTip.ShowTooltip((tt as Control));

				}
			}
			else if (frm.ttToolTip.IsTooltipVisible)
			{
				frm.ttToolTip.HideTooltip();
			}
		}

		/// <summary>
		/// The group box is visited first, then each child. Visitable children run their own
		/// Accept, so nested containers are walked recursively; the others are visited as a plain
		/// Control.
		/// </summary>
		public void Accept(IVisitor Visitor)
		{
			Visitor.GetVisitorForType<GroupBoxC>().Visit(this);
			foreach (Control c in Controls)
			{
				IVisitable cc = c as IVisitable;
				if (cc == null)
				{
					Visitor.GetVisitorForType<Control>().Visit(c);
				}
				else
				{
					cc.Accept(Visitor);
				}
			}
		}
	}
}
