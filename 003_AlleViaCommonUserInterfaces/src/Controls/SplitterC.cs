/*
 * Expandable splitter pinned to the shared splitter style and form font, which saves and restores
 * the size of the control it expands. SaveState records the width when docked left or right and
 * the height for any other docking except None, and LoadState writes a parsed number back along
 * the same axis.
 */
using DevComponents.DotNetBar;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Controls
{
    /// <summary>
    /// General splitter for forms
    /// </summary>
    [Description("General splitter for forms")]
    [ToolboxItem(true)]
    public class SplitterC : ExpandableSplitter, IVisitable, IStateSavable
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public SplitterC()
        {
            // Style goes through the overriding property, which applies the shared default
            // whatever is assigned.
            Style = Defaults.DotNetBar_SplitterStyle;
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
            set { base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
        }
        /// <summary>
        /// Use defined standard style
        /// </summary>
        [Browsable(false)]
        public new eSplitterStyle Style
        {
            get { return base.Style; }
            // The assigned value is ignored; the shared default style always applies.
            set { base.Style = Defaults.DotNetBar_SplitterStyle; }
        }
        #endregion

        #region Visitor pattern
        /// <summary>
        /// Accept the visitor asking for method of this type
        /// </summary>
        /// <param name="Visitor">Visitor requesting action</param>
        public virtual void Accept(IVisitor Visitor)
        {
            Visitor.GetVisitorForType<SplitterC>().Visit(this);
        }
        #endregion

        #region IStateSavable implementation
        /// <summary>
        /// Saves state of the control
        /// </summary>
        public string SaveState()
        {
            // Without docking or a linked control there is no size to keep, so an empty string is
            // saved, which LoadState then fails to parse and ignores.
            if (Dock == DockStyle.None || ExpandableControl == null) return "";
            if (Dock == DockStyle.Left || Dock == DockStyle.Right)
            {
                // Docked Left next to a 240-pixel-wide expandable control, the saved state is
                // "240".
                return ExpandableControl.Width.ToString();
            }
            // Top, Bottom and Fill docking fall through to the height.
            return ExpandableControl.Height.ToString();
        }
        /// <summary>
        /// Loads previously saved state of the control
        /// </summary>
        public void LoadState(string OldState)
        {
            // The same guards as SaveState, so a state is applied only under the docking and
            // linked control that produced it.
            if (Dock == DockStyle.None || ExpandableControl == null) return;
            // Text that is not an integer leaves the size unchanged.
            if (!int.TryParse(OldState, out int Pos)) return;
            if (Dock == DockStyle.Left || Dock == DockStyle.Right)
            {
                ExpandableControl.Width = Pos;
            }
            else
            {
                ExpandableControl.Height = Pos;
            }
        }
        #endregion
    }
}
