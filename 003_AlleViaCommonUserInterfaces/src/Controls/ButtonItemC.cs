using System;
using System.ComponentModel;

namespace AlleVia.Common.UserInterfaces.Controls
{
   /// <summary>
   /// Button item
   /// </summary>
   [ToolboxItem(false)]
   [Description("Button item class")]
   public class ButtonItemC : DevComponents.DotNetBar.ButtonItem, IVisitable
   {
      /// <summary>
      /// Constructor
      /// </summary>
      public ButtonItemC()
         : base()
      {
         // The ThemeAware setter ignores its value and always applies
         // Defaults.DotNetBar_ThemeAware.
         ThemeAware = Defaults.DotNetBar_ThemeAware;
         this.TextChanged += (s, e) =>
            {
               // While the keyboard hook is in use, any text change on a visible item drops its
               // own shortcuts unless DoNotDisableShortcutWhenHooked is set.
               if (!DoNotDisableShortcutWhenHooked && this.Visible && Defaults.UseHook) this.Shortcuts.Clear();
            };
         this.Click += new EventHandler(this_Click);
      }
      /// <summary>
      /// Constructor
      /// </summary>
      /// <param name="ItemName">Name for item</param>
      /// <param name="ItemText">Text for item</param>
      public ButtonItemC(string ItemName, string ItemText)
         : base(ItemName, ItemText)
      {
         ThemeAware = Defaults.DotNetBar_ThemeAware;
         this.TextChanged += (s, e) =>
         {
            if (!DoNotDisableShortcutWhenHooked && this.Visible && Defaults.UseHook) this.Shortcuts.Clear();
         };
         this.Click += new EventHandler(this_Click);
      }
      /// <summary>
      /// If true, disables shortcut clearing, when the shortcuts are hooked with AlleVia keyboard hook.
      /// </summary>
      [Browsable(true)]
      [Category("Design")]
      [Description("")]
      [DefaultValue(false)]
      public bool DoNotDisableShortcutWhenHooked { get; set; }

      #region Design hides
      /// <summary>
      /// ThemeAware
      /// </summary>
      [Browsable(false)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public bool ThemeAware
      {
         get
         {
            return base.ThemeAware;
         }
         set
         {
            // The assigned value is discarded so every item keeps the shared theme setting.
            base.ThemeAware = Defaults.DotNetBar_ThemeAware;
         }
      }

      #endregion

      /// <summary>
      /// Stalker method
      /// </summary>
      /// <param name="sender">sender</param>
      /// <param name="e">event args</param>
      private void this_Click(object sender, EventArgs e)
      {
         if (Defaults.Stalker != null)
         {
            // The name is reported with an " (item)" suffix on each click while a Stalker is set.
            Defaults.Stalker.UserAction(this.Name + " (item)");
         }
      }
      /// <summary>
      /// Visit method
      /// </summary>
      /// <param name="Visitor">Visitor</param>
      public virtual void Accept(IVisitor Visitor)
      {
         Visitor.GetVisitorForType<ButtonItemC>().Visit(this);
      }
   }
}
