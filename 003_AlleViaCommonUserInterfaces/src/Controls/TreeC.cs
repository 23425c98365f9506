/*
 * Wraps the AdvTree control so that each instance keeps the default tree color scheme and form
 * font family, and can be reached by a visitor through IVisitable. The constructor and the
 * property setters force these defaults, so code or the designer can change only the font's size
 * and style.
 */
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using DevComponents.AdvTree;
using System.Windows.Forms;
using DevComponents.DotNetBar;


namespace AlleVia.Common.UserInterfaces.Controls
{
    /// <summary>
    /// Summary description for Tree.
    /// </summary>
    [Description("General tree control for forms")]
    [ToolboxItem(true)]
    public class TreeC : AdvTree, IVisitable
    {
        // *** Constructors ***
        public TreeC()
        {
            ColorSchemeStyle = Defaults.DotNetBar_TreeColorScheme;

            // Rebuilds the font only when its family differs, keeping the current size, style,
            // unit and charset.
            if (this.Font.Name != Defaults.Style_FormFontName)
            {
                base.Font = new Font(Defaults.Style_FormFontName, this.Font.Size, this.Font.Style, this.Font.Unit,
                                                           this.Font.GdiCharSet, this.Font.GdiVerticalFont);
            }
        }

        // *** Properties ***

        [Browsable( false )]
        public Font Font
        {
            get
            {
                return base.Font;
            }
            set
            {
                base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit,
                                                          value.GdiCharSet, value.GdiVerticalFont);
                
            }
        }

        [Browsable(false)]
        [Category("Appearance")]
        [Description("Indicates the color scheme style.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        new public eColorSchemeStyle ColorSchemeStyle
        {
            get { return base.ColorSchemeStyle; }
            // Ignores the incoming value and reapplies the default scheme.
            set { base.ColorSchemeStyle = Defaults.DotNetBar_TreeColorScheme; }
        }

        // *** Methods ***

        #region IVisitable Members

        public virtual void Accept(IVisitor Visitor)
        {
            // Asks the visitor for its TreeC-specific visitor and passes this tree to it.
            Visitor.GetVisitorForType<TreeC>().Visit(this);
        }

        #endregion
    }
}
