/*
 * Appends keyboard shortcut text to the tooltips of ribbon and toolbar items whose command is a
 * CommandC carrying a shortcut. For a ribbon, the code walks the control tree down to each
 * RibbonBar; for a toolbar, it takes the item list directly. Both routes pass item collections to
 * updateShortCutsInItems, which opens ItemContainer groups one level deep and calls
 * AddCommandShortcut on each item.
 */
using System;
using System.Windows.Forms;

namespace AlleVia
{
    public static class Extensions
    {
        public static void AddCommandShortcut(this DevComponents.DotNetBar.BaseItem Item)
        {
            // Items bound to any other command type, or to no command, are left untouched.
            if (Item.Command is Common.UserInterfaces.Controls.CommandC == true)
            {
                var Shortcut = ((Common.UserInterfaces.Controls.CommandC)Item.Command).Shortcut;

                if (Shortcut != DevComponents.DotNetBar.eShortcut.None)
                {
                    // The Contains check keeps a repeated call from registering the same shortcut
                    // a second time.
                    if (Item.Shortcuts.Contains(Shortcut) == false)

                    {
                        Item.Shortcuts.Add(((Common.UserInterfaces.Controls.CommandC)Item.Command).Shortcut);
                    }

                    var ShortcutText = "";
                    if (Item.Shortcuts?.Count > 0)
                    {
                        // Only the first registered shortcut is turned into text. A plus is
                        // inserted after each modifier in its enum name, so CtrlShiftS becomes
                        // Ctrl+Shift+S.
                        ShortcutText = Item.Shortcuts[0].ToString();
                        ShortcutText = ShortcutText.Replace("Alt", "Alt+");
                        ShortcutText = ShortcutText.Replace("Ctrl", "Ctrl+");
                        ShortcutText = ShortcutText.Replace("Shift", "Shift+");
                        ShortcutText = ShortcutText.Replace("Alt", "Alt+");
                        ShortcutText = ShortcutText.Replace("Ins", "Ins+");
                        ShortcutText = ShortcutText.Replace("Del", "Del+");

                        // A name ending in a key that is also replaced, such as CtrlIns, becomes
                        // Ctrl+Ins+ above, so the trailing plus is trimmed here to give Ctrl+Ins.
                        ShortcutText = ShortcutText.TrimEnd('+');

                        ShortcutText = " (" + ShortcutText + ")  ";


                        // The text is appended to the existing tooltip, so with CtrlS the tooltip
                        // ends in " (Ctrl+S)  ".
                        Item.Tooltip = Item.Tooltip + ShortcutText;
                    }
                }
            }
        }

        public static void AddCommandsShortcuts(this Common.UserInterfaces.Controls.RibbonMainC Ribbon)
        {
            updateShortCutsRecursively(Ribbon);
        }

        public static void AddCommandsShortcuts(this Common.UserInterfaces.Controls.ToolBarC Toolbar)
        {
            updateShortCutsInItems(Toolbar.Items);
        }

        static void updateShortCutsRecursively(Control topcontrol)
        {
            foreach (Control control in topcontrol.Controls)
            {
                // A RibbonBar's items are processed and its child controls are not searched
                // further. Every other control is descended into.
                if (control is DevComponents.DotNetBar.RibbonBar)
                {
                    updateShortCutsInItems(((DevComponents.DotNetBar.RibbonBar)control).Items);
                }
                else
                {
                    updateShortCutsRecursively(control);
                }
            }
        }

        static void updateShortCutsInItems(DevComponents.DotNetBar.SubItemsCollection itemsCollection)
        {
            foreach (DevComponents.DotNetBar.BaseItem item in itemsCollection)
            {
                // Only one level of container nesting is expanded. A container inside a container
                // gets AddCommandShortcut called on itself rather than on its children.
                if (item is DevComponents.DotNetBar.ItemContainer)
                {
                    foreach (DevComponents.DotNetBar.BaseItem subitem in item.SubItems)
                    {
                        subitem.AddCommandShortcut();
                    }
                }
                else
                {
                    item.AddCommandShortcut();
                }
            }
        }
    }
}
