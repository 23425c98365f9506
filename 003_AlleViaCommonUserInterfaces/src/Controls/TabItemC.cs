/*
 * A SuperTabItem fixed to the Office2010 style with ThemeAware taken from Defaults. Its Accept
 * visits the tab and then the panel attached to it. The hidden ThemeAware setter ignores assigned
 * values.
 */
using System.ComponentModel;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{

    /// <summary>
    /// Tab item control
    /// </summary>
    [ToolboxItem(true)]
    [Description("Tab Item with styles and behavior")]
    public class TabItemC : SuperTabItem, IVisitable
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        public TabItemC()
        {// Tab item constructor
            base.Style = eDotNetBarStyle.Office2010;
            ThemeAware = Defaults.DotNetBar_ThemeAware;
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

        /// <summary>Accept the visitor</summary>
        /// <param name="Visitor">Visitor pattern</param>
        public void Accept(IVisitor Visitor)
        {
            // The tab is visited before its content. A tab with no AttachedControl stops here. A
            // TabControlPanelC attached to it continues into its own children.
            Visitor.GetVisitorForType<TabItemC>().Visit(this);
            if (AttachedControl != null)
            {
                var ctrl = AttachedControl as IVisitable;
                if (ctrl != null)
                    ctrl.Accept(Visitor);
                else
                    Visitor.GetVisitorForType<Control>().Visit(AttachedControl);
            }
        }
    }
}
