/*
 * A SuperTabControlPanel that always scrolls, uses the form font family, takes ThemeAware from
 * Defaults, and paints its background with the form back color of the current Office2007 renderer.
 * The AutoScroll, Font and ThemeAware setters ignore or rewrite what callers assign. Accept visits
 * the panel and then each direct child.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Rendering;

namespace AlleVia.Common.UserInterfaces.Controls
{

    /// <summary>Tab control panel</summary>
    [ToolboxItem(true)]
    [Description("Tab control panel with styles and behavior")]
    public class TabControlPanelC : SuperTabControlPanel, IVisitable
    {
        /// <summary>Tab control panel constructor</summary>
        public TabControlPanelC()
        {
            // The AutoScroll setter forces true whatever is passed.
            AutoScroll = true;
            ColorSchemeStyle = eDotNetBarStyle.Office2010;
            if (Font.Name != Defaults.Style_FormFontName)
                Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style,
                    Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            ThemeAware = Defaults.DotNetBar_ThemeAware;
        }

        /// <summary>On paint override method</summary>
        /// <param name="e">Paint arguments</param>
        protected override void OnPaint(PaintEventArgs e)
        {
            // Only an Office2007Renderer supplies the color table. With any other renderer the
            // method returns without painting, and base painting is not called on either path.
            var renderer = GlobalManager.Renderer as Office2007Renderer;
            if (renderer == null)
                return; // exit
            Office2007ColorTable clr = renderer.ColorTable;
            // Only the clip rectangle, the area being repainted, is filled, using the form back
            // color of the active color table.
            e.Graphics.FillRectangle(new SolidBrush(clr.Form.BackColor), e.ClipRectangle);
        }
 
        /// <summary>Override attribute</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new bool ThemeAware
        {
            get { return base.ThemeAware; }
            // Any assigned value is discarded in favor of Defaults.DotNetBar_ThemeAware.
            set { base.ThemeAware = Defaults.DotNetBar_ThemeAware; }
        }

        /// <summary>Override attribute</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new Font Font
        {
            get { return base.Font; }
            // Only the family is replaced; for example, assigning 12pt bold Arial yields 12pt bold
            // in Defaults.Style_FormFontName.
            set { base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
        }

        /// <summary>Always true</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override bool AutoScroll
        {
            get { return base.AutoScroll; }
            // The value is discarded, so scrolling cannot be turned off.
            set
            {
                // Always true
                base.AutoScroll = true;
            }
        }

        /// <summary>Accept the visitor</summary>
        /// <param name="Visitor">Visitor pattern</param>
        public void Accept(IVisitor Visitor)
        {
            // The panel is visited first, then each direct child. An IVisitable child recurses on
            // its own; any other child gets the Control visitor, so deeper levels depend on the
            // child's own Accept.
            Visitor.GetVisitorForType<TabControlPanelC>().Visit(this);
            foreach (Control ctrl in Controls)
            {
                var ctrl1 = ctrl as IVisitable;
                if (ctrl1 != null)
                    ctrl1.Accept(Visitor);
                else
                    Visitor.GetVisitorForType<Control>().Visit(ctrl);
            }
        }
    }
}
