/*
 * Flow-layout panel that paints its own background from the active DotNetBar color table, keeps
 * scrolling switched on, forces the shared form font and shows tooltips for children that carry
 * tooltip text. Resize and scroll invalidate the panel, and OnPaint then refills the area to
 * redraw. Mouse moves reach the owning FormC and drive its shared ttToolTip. Accept visits the
 * panel and then each direct child, handing over to children that accept visitors themselves.
 */
using DevComponents.DotNetBar.Rendering;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Controls
{
    /// <summary>
    /// Panel with flow layout
    /// </summary>
    [System.ComponentModel.Description("Panel with flow layout")]
    [System.ComponentModel.ToolboxItem(true)]
    public class PanelC : FlowLayoutPanel, IVisitable
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public PanelC()
        {
            BackColor = Color.Transparent;
            AutoScroll = true;
            DoubleBuffered = true;
            // The base font is rebuilt only when its family differs from the form font; size,
            // style, unit, character set and vertical flag are carried over.
            if (Font.Name != Defaults.Style_FormFontName)
            {
                base.Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            }
        }

        #region Protected events
        /// <summary>
        /// OnPaint event
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            // Without an Office2007Renderer as the global renderer nothing is painted, not even
            // BackColor.
            Office2007Renderer R = GlobalManager.Renderer as Office2007Renderer;
            if (R == null) return;

            Office2007ColorTable CT = R.ColorTable;

            // Any BackColor that is not fully opaque gets the form background underneath first;
            // with the default transparent BackColor (alpha 0) only this fill runs, and with alpha
            // 128 both fills run, so the colour is drawn over the form colour.
            if (BackColor.A != 255)
            {
                e.Graphics.FillRectangle(new SolidBrush(CT.Form.BackColor), e.ClipRectangle);
            }
            if (BackColor.A != 0)
            {
                e.Graphics.FillRectangle(new SolidBrush(BackColor), e.ClipRectangle);
            }
        }
        /// <summary>
        /// OnMouseMove event
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            FormC FG = FindForm() as FormC;
            if (FG == null) return;
            // Only direct children under the pointer are found, and a hit is then used as a
            // Control, so a child implementing IWithToolTip is expected to be one.
            IWithToolTip CS = GetChildAtPoint(e.Location) as IWithToolTip;
            if (CS != null)
            {
                // A tooltip that is already showing is left alone, so moving from one tooltip
                // child straight to another keeps the first tip until the pointer reaches an area
                // with no tooltip child.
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
        /// <summary>
        /// OnResize event
        /// </summary>
        protected override void OnResize(EventArgs eventargs)
        {
            // Invalidating the whole panel makes OnPaint redo the background fill for the new
            // size.
            Invalidate();
            base.OnResize(eventargs);
        }
        /// <summary>
        /// OnScroll event
        /// </summary>
        protected override void OnScroll(ScrollEventArgs se)
        {
            // The same full invalidation after scrolling, so the background is repainted at the
            // new scroll offset.
            Invalidate();
            base.OnScroll(se);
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
        /// <summary>
        /// AlwaysAutoScroll - always included
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public override bool AutoScroll { 
            get { return base.AutoScroll; }
            // Any assigned value is ignored and scrolling stays on, so setting false from code or
            // the designer has no effect.
            set { base.AutoScroll = true; } 
        }
        #endregion

        /// <summary>
        /// Dynamic call to the right visitor method for this control
        /// </summary>
        /// <param name="Visitor">Visitor requesting action</param>
        public void Accept(IVisitor Visitor)
        {
            Visitor.GetVisitorForType<PanelC>().Visit(this);
            // Children that implement IVisitable walk their own subtree; all others get the
            // generic Control visitor and are not descended into.
            foreach (Control Control in Controls)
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
}
