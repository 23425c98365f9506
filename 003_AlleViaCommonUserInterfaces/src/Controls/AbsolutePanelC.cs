/*
 * A DevComponents panel that keeps the shared form font family whatever font it is given, and
 * passes a visitor through itself and then through each of its child controls.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{
	/// <summary>
	/// Panel whose children keep the positions they are given, with the shared font.
	/// </summary>
	[ToolboxItem(true)]
	[Description("Panel with absolute layout")]
	public class AbsolutePanelC : PanelEx, IVisitable
	{
		public AbsolutePanelC()
		{
			// Only the family is replaced: size, style, unit and character set of the current font
			// are kept.
			if (Font.Name != Defaults.Style_FormFontName)
			{
				base.Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
			}
		}

		[Browsable(false)]
		public new Font Font
		{
			get { return base.Font; }
			// Any font assigned here is rebuilt with Defaults.Style_FormFontName as its family, so
			// callers can change size and style but not the family.
			set { base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
		}

		public void Accept(IVisitor Visitor)
		{
			Visitor.GetVisitorForType<AbsolutePanelC>().Visit(this);
			// A child that is IVisitable runs its own Accept, so nested panels are walked depth
			// first; any other child goes to the visitor for plain Control.
			foreach (Control C in Controls)
			{
				IVisitable V = C as IVisitable;
				if (V == null)
					Visitor.GetVisitorForType<Control>().Visit(C);
				else
					V.Accept(Visitor);
			}
		}
	}
}
