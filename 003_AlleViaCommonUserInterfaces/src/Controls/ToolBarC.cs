/*
 * A DotNetBar Bar with a transparent background, the Office2010 style, the form font family, and
 * ThemeAware pinned to Defaults. Accept visits the bar and then each top-level item.
 */
using System.ComponentModel;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{

    /// <summary>Toolbar container control</summary>
    [ToolboxItem(true)]
    [Description("Customized toolbar")]
    public class ToolBarC : Bar, IVisitable
    {
        /// <summary>ToolbarC constructor</summary>
        public ToolBarC()
            : base()
        {
            BackColor = System.Drawing.Color.Transparent;
            Style = eDotNetBarStyle.Office2010;
            
            // The font is replaced only when its family differs; the setter keeps the other font
            // attributes.
            if (Font.Name!= Defaults.Style_FormFontName)
                Font = new System.Drawing.Font(Defaults.Style_FormFontName, Font.Size, Font.Style, 
                    Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            ThemeAware = Defaults.DotNetBar_ThemeAware;
        }

        /// <summary>Attribute override</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new bool ThemeAware
        {
            get { return base.ThemeAware; }
            // Any assigned value is discarded in favor of Defaults.DotNetBar_ThemeAware.
            set { base.ThemeAware = Defaults.DotNetBar_ThemeAware; }
        }

        /// <summary>Attribute override</summary>
        [Browsable(false)]
        public new System.Drawing.Font Font
        {
            get { return base.Font; }
            set
            {
                // Only the family is forced; size, style, unit and character set come from the
                // assigned font.
                base.Font = new System.Drawing.Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit,
                    value.GdiCharSet, value.GdiVerticalFont);
            }
        }

        /// <summary>Accept the visitor</summary>
        /// <param name="Visitor">Visitor pattern</param>
        public void Accept(IVisitor Visitor)
        {
            // The bar is visited first. IVisitable items such as ToolStripMenuItemC recurse into
            // their sub-items; any other item gets the BaseItem visitor.
            Visitor.GetVisitorForType<ToolBarC>().Visit(this);
            foreach (BaseItem it in base.Items)
            {
                IVisitable ctrl = it as IVisitable;
                if (ctrl == null)
                    Visitor.GetVisitorForType<BaseItem>().Visit(it);
                else
                    ctrl.Accept(Visitor);
            }
        }
    }
}
