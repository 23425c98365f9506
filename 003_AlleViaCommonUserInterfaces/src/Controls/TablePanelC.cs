/*
 * A TableLayoutPanel with a transparent background and the form font family. On mouse move it
 * shows the tooltip of the child under the pointer through the owning FormC's ttToolTip. Accept
 * visits the panel and then each direct child.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Controls
{

    /// <summary>Panel container control that wrap a table layout</summary>
    [ToolboxItem(true)]
    [Description("Panel with table layout")]
    public class TablePanelC : TableLayoutPanel, IVisitable
    {
        /// <summary>Contructor</summary>
        public TablePanelC()
            : base()
        {
            BackColor = Color.Transparent;
            // The font is replaced only when its family differs; size, style, unit and character
            // set are kept.
            if (Font.Name != Defaults.Style_FormFontName)
                Font = new Font(Defaults.Style_FormFontName, Font.Size,
                    Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
        }

        /// <summary>Attribute that overrides the default value</summary>
        [Browsable(false)]
        public new Font Font
        {
            get { return base.Font; }
            set
            {
                base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit,
                    value.GdiCharSet, value.GdiVerticalFont);
            }
        }

        /// <summary>
        /// Tooltip handling runs only when the panel is hosted on a FormC; on any other form, only
        /// the base mouse handling happens.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            var parentForm = FindForm() as FormC;

            if (parentForm == null)
                return;

            // GetChildAtPoint finds the direct child under the pointer in panel coordinates, and
            // only children implementing IWithToolTip, such as TextBoxC, qualify. An empty cell or
            // any other child hides a visible tooltip.
            var ctrl = GetChildAtPoint(e.Location) as IWithToolTip;
            if (ctrl != null)
            {
                // A tooltip is shown only for non-blank text on a visible child while no tooltip
                // is already showing. Repeated mouse moves over the same child therefore do not
                // show it again.
                if (!string.IsNullOrWhiteSpace(ctrl.ToolTipC)
                    && (ctrl as Control).Visible 
                    && !parentForm.ttToolTip.IsTooltipVisible)
                {
                    // Automatic repositioning and below-control placement are switched off before
                    // each show.
                    parentForm.ttToolTip.CheckTooltipPosition = false;
                    parentForm.ttToolTip.PositionBelowControl = false;
                    parentForm.ttToolTip.ShowTooltip((ctrl as Control));
                }
            }
            else
                if (parentForm.ttToolTip.IsTooltipVisible)
                    parentForm.ttToolTip.HideTooltip();
        }
        /// <summary>
        /// Accept a visit of the visitor
        /// </summary>
        /// <param name="Visitor">Visitor pattern</param>
        public void Accept(IVisitor Visitor)
        {
            // The panel is visited first, then each direct child, either through its own Accept or
            // through the Control visitor.
            Visitor.GetVisitorForType<TablePanelC>().Visit(this);
            foreach (Control ctrl in Controls)
                if (ctrl is IVisitable)
                    ((IVisitable)ctrl).Accept(Visitor);
                else
                    Visitor.GetVisitorForType<Control>().Visit(ctrl);
        }
    }
}
