/*
 * A SuperTabControl that pins its tab style to Defaults and its font family to the form font, and
 * passes a visitor through its tabs. The constructor applies these defaults. The hidden Font and
 * TabStyle setters keep them in place by replacing whatever a caller assigns.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{

    /// <summary> Tab control</summary>
    [ToolboxItem(true)]
    [Description("Tab control with styles and behavior")]
    public class TabControlC : SuperTabControl, IVisitable
    {
        /// <summary>
        /// Tab control constructor
        /// </summary>
        public TabControlC()
            : base()
        {
            // The TabStyle setter ignores the value given, so this always applies
            // Defaults.DotNetBar_TabStyle.
            TabStyle = Defaults.DotNetBar_TabStyle;
            
            // The font is replaced only when its family differs; the Font setter keeps the size,
            // style, unit and character set.
            if (Font.Name != Defaults.Style_FormFontName)
                Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style,
                    Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            // Keyboard hooking on the tab strip follows the application-wide Defaults.UseHook
            // flag.
            TabStrip.UseHook = Defaults.UseHook;
        }

        /// <summary>Attribute override</summary>
        [Browsable(false)]
        public new Font Font
        {
            get { return base.Font; }
            set
            {
                base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet,
                    value.GdiVerticalFont);
            }
        }

        /// <summary>Attribute override</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new eSuperTabStyle TabStyle
        {
            get { return base.TabStyle; }
            // Any assigned value is discarded.
            set { base.TabStyle = Defaults.DotNetBar_TabStyle; }
        }

        /// <summary>Accept the visitor</summary>
        /// <param name="Visitor">Visitor pattern</param>
        public void Accept(IVisitor Visitor)
        {
            // The control is visited first and then each tab in order. A tab that implements
            // IVisitable, such as TabItemC, runs its own traversal; any other tab gets the
            // SuperTabItem visitor.
            Visitor.GetVisitorForType<TabControlC>().Visit(this);
            foreach (SuperTabItem item in Tabs)
            {
                var oper = item as IVisitable;
                if (oper != null)
                    oper.Accept(Visitor);
                else
                    Visitor.GetVisitorForType<SuperTabItem>().Visit(item);
            }
        }
    }
}
