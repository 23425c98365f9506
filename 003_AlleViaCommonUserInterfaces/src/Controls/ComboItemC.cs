using DevComponents.DotNetBar;
using System.ComponentModel;

namespace AlleVia.Common.UserInterfaces.Controls
{
   /// <summary>
   /// Combo item
   /// </summary>
   [ToolboxItem(false)]
   [Description("Combo item class")]
   public class ComboItemC : ComboBoxItem, IVisitable
   {
      /// <summary>
      /// Constructor
      /// </summary>
      public ComboItemC()
         : base()
      {
         // ThemeAware ignores its value and always takes Defaults.DotNetBar_ThemeAware.
         ThemeAware = Defaults.DotNetBar_ThemeAware;
         this.TextChanged += (s, e) =>
         {
            // While the hook is in use, a text change on a visible item clears its shortcuts
            // unless DoNotDisableShortcutWhenHooked is set.
            if (!DoNotDisableShortcutWhenHooked && this.Visible && Defaults.UseHook) this.Shortcuts.Clear();
         };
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
            // The value is discarded to keep the shared theme setting.
            base.ThemeAware = Defaults.DotNetBar_ThemeAware;
         }
      }

      #endregion
      /// <summary>
      /// Constructor
      /// </summary>
      /// <param name="ItemName">Name for item</param>
      /// <param name="ItemText">Text for item</param>
      public ComboItemC(string ItemName, string ItemText)
         : base(ItemName, ItemText)
      {
         // Same setup as the parameterless constructor; both must stay in step.
         ThemeAware = Defaults.DotNetBar_ThemeAware;
         this.TextChanged += (s, e) =>
         {
            if (!DoNotDisableShortcutWhenHooked && this.Visible && Defaults.UseHook) this.Shortcuts.Clear();
         };
      }
      /// <summary>
      /// Visit method
      /// </summary>
      /// <param name="Visitor">Visitor</param>
      public virtual void Accept(IVisitor Visitor)
      {
         Visitor.GetVisitorForType<ComboItemC>().Visit(this);
      }
   }
}
