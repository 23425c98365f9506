/*
 * Expandable DotNetBar panel that forces the shared form font and theme setting, grows to fit its
 * contents once expanded, shows child tooltips through the owning FormC, and can save and restore
 * whether it is expanded. SaveState and LoadState exchange the Expanded flag as text. Accept
 * visits the panel and then its remaining child controls, leaving out the panel's own title bar
 * and scroll bars.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace AlleVia.Common.UserInterfaces.Controls
{
    /// <summary>
    /// Show/hide type of panel
    /// </summary>
    [Description("Show/hide type of panel")]
    [ToolboxItem(true)]
    public class PanelExpandableC : ExpandablePanel, IVisitable, IStateSavable
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public PanelExpandableC()
        {
            // Only a font from another family is replaced; size and style stay as they are.
            if (Font.Name != Defaults.Style_FormFontName)
            {
                base.Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            }
            ThemeAware = Defaults.DotNetBar_ThemeAware;
            // The expand handler is attached only outside design mode, so toggling the panel in
            // the designer does not switch on auto-sizing.
            if (!DesignMode)
            {
                ExpandedChanged += (s, e) => { this_ExpandedChanged(); };
            }
        }

        #region Properties
        /// <summary>
        /// Gets or sets whether ribbon control is aware of themes
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new bool ThemeAware
        {
            get { return base.ThemeAware; }
            // The assigned value is discarded and the shared default is applied instead.
            set { base.ThemeAware = Defaults.DotNetBar_ThemeAware; }
        }
        #endregion
        #region Private events
        /// <summary>
        /// Collapsing leaves AutoSize and GrowOnly in place; nothing in this class turns them back
        /// off.
        /// </summary>
        private void this_ExpandedChanged()
        {
            // Autosize so size of control changes to fit its expanded state/contents
            if (Expanded == true)
            {
                AutoSizeMode = AutoSizeMode.GrowOnly;
                AutoSize = true;
            }
        }
        #endregion

        #region Protected events
        /// <summary>
        /// OnMouseMove event
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            FormC FG = FindForm() as FormC;
            if (FG == null) return;
            // Same tooltip logic as the flow panel: only direct children are hit-tested, a tip
            // already showing is kept, and the tip is hidden when the pointer is over no tooltip
            // child.
            IWithToolTip CS = GetChildAtPoint(e.Location) as IWithToolTip;
            if (CS != null)
            {
                if (!string.IsNullOrWhiteSpace(CS.ToolTipC) && (CS as Control).Visible && !FG.ttToolTip.IsTooltipVisible)
                {
                    FG.ttToolTip.CheckTooltipPosition = false;
                    FG.ttToolTip.PositionBelowControl = false;
                    FG.ttToolTip.ShowTooltip(CS as Control);
                }
            }
            else
            {
                if (FG.ttToolTip.IsTooltipVisible)
                {
                    FG.ttToolTip.HideTooltip();
                }
            }
        }
        #endregion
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
        #endregion
        #region Visitor pattern
        /// <summary>
        /// Accept the visitor asking for method of this type
        /// </summary>
        /// <param name="Visitor">Visitor requesting action</param>
        public void Accept(IVisitor Visitor)
        {
            Visitor.GetVisitorForType<PanelExpandableC>().Visit(this);
            foreach (Control Control in Controls)
            {
                // The title bar, the advanced scroll bars and any child whose runtime type name is
                // exactly Control are skipped before the visitor sees the children.
                if (!(Control is PanelExTitle) && !(Control is VScrollBarAdv) && !(Control is DevComponents.DotNetBar.ScrollBar.HScrollBarAdv) && Control.GetType().Name != "Control")
                {
                    IVisitable Visitable = Control as IVisitable;
                    if (Visitable == null)
                    {
                        Visitor.GetVisitorForType<Control>().Visit(Control);
                    }
                    else
                    {
                        Visitable.Accept(Visitor);
                    }
                }
            }
        }
        #endregion

        #region IStateSavable implementation
        /// <summary>
        /// Saves state of the control
        /// </summary>
        public string SaveState()
        {
            // Produces "True" or "False", which LoadState parses back.
            return Expanded.ToString();
        }
        /// <summary>
        /// Loads previously saved state of the control
        /// </summary>
        public void LoadState(string OldState)
        {
            bool Exp;
            // Text that is not a boolean, including an empty or null state, leaves Expanded
            // unchanged.
            if (!bool.TryParse(OldState, out Exp)) return;
            Expanded = Exp;
        }
        #endregion
    }
}
