/*
 * A ButtonItem with 16 by 16 images and its color table and ThemeAware taken from Defaults. It
 * drops its keyboard shortcuts when hooking is enabled. ToolTipText maps onto Tooltip. Accept
 * visits the item, then its sub-items, then its Command.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{
    
    /// <summary>Menu container control</summary>
    [ToolboxItem(true)]
    [Description("General main menu strip item for forms")]
    public class ToolStripMenuItemC : ButtonItem, IVisitable
    {
        /// <summary>ToolStripMenuC contructor</summary>
        public ToolStripMenuItemC()
            : base()
        {
            // Images are drawn at a fixed 16 by 16 size.
            ImageFixedSize = new Size(16, 16);
            // The ColorTable setter ignores its value, so this always applies
            // Defaults.DotNetBar_ButtonItem_ColorTable.
            ColorTable = Defaults.DotNetBar_ButtonItem_ColorTable;
            ThemeAware = Defaults.DotNetBar_ThemeAware;
            // Clearing happens only when the text changes and only while the item is visible and
            // Defaults.UseHook is on. Setting DoNotDisableShortcutWhenHooked keeps the shortcuts.
            TextChanged += (s, e) =>
            {
                if (!DoNotDisableShortcutWhenHooked)
                    if (Visible && Defaults.UseHook)
                        this.Shortcuts.Clear();
            };
        }

        /// <summary>
        /// It disables the shortcut combinaton in case of hooked application
        /// </summary>
        [Browsable(true)]
        [Category("Design")]
        [Description("")]
        [DefaultValue(false)]
        public bool DoNotDisableShortcutWhenHooked { get; set; }

        /// <summary>Attribute override</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new bool ThemeAware
        {
            get { return base.ThemeAware; }
            set { base.ThemeAware = Defaults.DotNetBar_ThemeAware; }
        }

        /// <summary>
        /// This property is provied in order to have a compatibility with old UI controls
        /// </summary>
        public string ToolTipText
        {
            // Both names read and write the same Tooltip text.
            get { return Tooltip; }
            set { Tooltip = value; }
        }

        /// <summary>Attribute override</summary>
        [Browsable(false)]
        public new eButtonColor ColorTable
        {
            get { return base.ColorTable; }
            // Any assigned value is discarded in favor of
            // Defaults.DotNetBar_ButtonItem_ColorTable.
            set { base.ColorTable = Defaults.DotNetBar_ButtonItem_ColorTable; }
        }

        /// <summary>Accept the visitor</summary>
        /// <param name="Visitor">Visitor pattern</param>
        public virtual void Accept(IVisitor Visitor)
        {
            // Visits follow this order: the item, its sub-items in order, then its Command. A null
            // Command is skipped. A Command that is not IVisitable gets the Command visitor.
            Visitor.GetVisitorForType<ToolStripMenuItemC>().Visit(this);
            foreach (BaseItem it in SubItems)
            {
                IVisitable ctrl = it as IVisitable;
                if (ctrl == null)
                    Visitor.GetVisitorForType<BaseItem>().Visit(it);
                else
                    ctrl.Accept(Visitor);
            }
            if (Command != null)
            {
                if (Command is IVisitable)
                    (Command as IVisitable).Accept(Visitor);
                else
                    Visitor.GetVisitorForType<Command>().Visit(Command);
            }
        }
    }
}
