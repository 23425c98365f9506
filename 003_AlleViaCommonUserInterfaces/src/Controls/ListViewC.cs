using DevComponents.DotNetBar.Controls;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;

namespace AlleVia.Common.UserInterfaces.Controls
{
    /// <summary>
    /// General list view
    /// </summary>
    [Description("General list view")]
    [ToolboxItem(true)]
    public class ListViewC : ListViewEx, IVisitable
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public ListViewC()
        {
            // The font is rebuilt only when the inherited font is not already the house font,
            // which avoids creating a new Font that isn't needed.
            if (Font.Name != Defaults.Style_FormFontName)
            {
                base.Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            }
        }
        #region Properties
        /// <summary>
        /// Use form font
        /// </summary>
        [Browsable(false)]
        public new Font Font
        {
            get { return base.Font; }
            // Assigning any font keeps its size and style but always swaps in the house font
            // family.
            set { base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
        }
        #endregion

        #region Visitor pattern
        /// <summary>
        /// Accept the visitor asking for method of this type
        /// </summary>
        /// <param name="Visitor">Visitor requesting action</param>
        public virtual void Accept(IVisitor Visitor)
        {
            Visitor.GetVisitorForType<ListViewC>().Visit(this);
        }
        #endregion
    }
}
