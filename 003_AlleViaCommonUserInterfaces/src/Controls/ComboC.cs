/*
 * General combo box that takes its style, font family and theme flag from Defaults and uses the
 * standard flat style. ThemeAware is redeclared so that every assignment writes the Defaults
 * value, and Font keeps the form font family. ToolTipC is stored locally and announced through
 * ToolTipCChanged.
 */
using System;
using System.ComponentModel;
using DevComponents.DotNetBar.Controls;
using System.Windows.Forms;
using System.Drawing;

namespace AlleVia.Common.UserInterfaces.Controls
{
   /// <summary>
   /// Combo
   /// </summary>
   [ToolboxItem(true)]
   [Description("General Combo box")]
   public class ComboC : ComboBoxEx, IVisitable, IWithToolTip
   {
      /// <summary>
      /// Constructor
      /// </summary>
      public ComboC()
         : base()
      {
         this.Style = Defaults.DotNetBar_Button_Style;
         // Only the family changes; size, style, unit and GDI settings are copied from the current
         // font.
         if (this.Font.Name != Defaults.Style_FormFontName)
            this.Font = new Font(Defaults.Style_FormFontName, this.Font.Size, this.Font.Style, this.Font.Unit, this.Font.GdiCharSet, this.Font.GdiVerticalFont);
         this.ToolTipC = "";
         // Whatever is passed here, the redeclared setter below stores
         // Defaults.DotNetBar_ThemeAware on the base.
         this.ThemeAware = Defaults.DotNetBar_ThemeAware;
         this.FlatStyle = FlatStyle.Standard;
      }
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
            // The incoming value is ignored, so assigning false from the designer or from code
            // still leaves the base flag equal to Defaults.DotNetBar_ThemeAware.
            base.ThemeAware = Defaults.DotNetBar_ThemeAware;
         }
      }
      #endregion

      /// <summary>
      /// For design, ToolTip string.
      /// </summary>
      private string _tooltip;

      /// <summary>
      /// ToolTip text changed event
      /// </summary>
      [Description("Tool tip text has been changed")]
      public event EventHandler ToolTipCChanged;
      /// <summary>
      /// Invokes ToolTipChange event
      /// </summary>
      /// <param name="e">Event args</param>
      protected virtual void OnToolTipCChanged(EventArgs e)
      {
         if (ToolTipCChanged != null)
            ToolTipCChanged(this, e);
      }

      #region Design
      /// <summary>
      /// Tooltip
      /// </summary>
      [Category("Appearance")]
      [DefaultValue("")]
      [Description("Tooltip text to show")]
      public string ToolTipC
      {
         get
         {
            return _tooltip;
         }
         set
         {
            // The comparison runs before null is turned into "", so null over "" still raises
            // ToolTipCChanged. The constructor's first assignment also raises it, because the
            // field starts as null.
            bool _new = _tooltip != value;
            _tooltip = value;
            if (_tooltip == null) _tooltip = "";
            if (_new) OnToolTipCChanged(EventArgs.Empty);
         }
      }
      /// <summary>
      /// Font
      /// </summary>
      [Browsable(false)]
      public new Font Font
      {
         get
         {
            return base.Font;
         }
         set
         {
            // This is the same rebuild as in the constructor. A null value fails on value.Size,
            // and callers holding a base-type reference reach the base Font instead.
            base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont);
         }
      }
      #endregion

      /// <summary>
      /// Visit method
      /// </summary>
      /// <param name="Visitor">Visitor</param>
      public virtual void Accept(IVisitor Visitor)
      {
         Visitor.GetVisitorForType<ComboC>().Visit(this);
      }
   }
}
