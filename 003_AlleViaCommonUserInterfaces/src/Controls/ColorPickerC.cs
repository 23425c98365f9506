/*
 * Color picker combo that takes its style, color table, theme flag and font family from Defaults.
 * Style, ColorTable and ThemeAware are redeclared with getters that read Defaults and setters that
 * keep nothing, so assignments from the designer or from code never change what they report.
 * SelectedColor converts between System.Drawing.Color and the picker's own color object. ToolTipC
 * is stored locally and announced through ToolTipCChanged.
 */
using System;
using System.ComponentModel;
using AlleVia.Common.Controls;
using AlleVia.Common.Controls.ColPick;
using System.Drawing;
using DevComponents.Editors;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.Controls
{
   /// <summary>
   /// Default color picker
   /// </summary>
   [ToolboxItem(true)]
   [Description("Default color picker with styles and behavior")]
   public class ColorPickerC : ComboBoxColorPicker, IVisitable, IWithToolTip
   {
      /// <summary>
      /// Constructor
      /// </summary>
      public ColorPickerC()
         : base()
      {
         // This assignment and the ones to ColorTable and ThemeAware below reach this class's
         // redeclared properties, whose setters discard the value.
         this.Style = Defaults.DotNetBar_Button_Style;
         this.ColorTable = Defaults.DotNetBar_Button_ColorTable;
         // Only the family changes; size, style, unit and GDI settings are copied from the current
         // font.
         if (this.Font.Name != Defaults.Style_FormFontName)
            this.Font = new Font(Defaults.Style_FormFontName, this.Font.Size, this.Font.Style, this.Font.Unit, this.Font.GdiCharSet, this.Font.GdiVerticalFont);
         this.ToolTipC = "";
         this.ThemeAware = Defaults.DotNetBar_ThemeAware ;
      }

      /// <summary>
      /// ThemeAware
      /// </summary>
      [Browsable(false)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public new bool ThemeAware
      {
         get
         {
            return Defaults.DotNetBar_ThemeAware;
         }
         set
         {
         }
      }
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
            // The comparison runs before null is turned into "", so assigning null over "" still
            // raises ToolTipCChanged. The constructor's first assignment also raises it, because
            // the field starts as null.
            bool _new = _tooltip != value;
            _tooltip = value;
            if (_tooltip == null) _tooltip = "";
            if (_new) OnToolTipCChanged(EventArgs.Empty);
         }
      }
      /// <summary>
      /// Color
      /// </summary>
      [Browsable(false)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public eButtonColor ColorTable
      {
         get
         {
            return Defaults.DotNetBar_Button_ColorTable;
         }
         set
         {
         }
      }
      /// <summary>
      /// Style
      /// </summary>
      [Browsable(false)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public new eDotNetBarStyle Style
      {
         get
         {
            return Defaults.DotNetBar_Button_Style;
         }
         set
         {
         }
      }
      /// <summary>
      /// SelectedColor
      /// </summary>
      [Browsable(false)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public new Color SelectedColor
      {
         get
         {
            // The result is rebuilt from the 32-bit ARGB value, so it is never a named color.
            // Picking Color.Red gives back a color with the same ARGB that is not equal to
            // Color.Red under ==, so compare colors with ToArgb.
            return System.Drawing.Color.FromArgb(base.Color.ToArgb());
         }
         set
         {
            // The incoming color is wrapped in the picker's CommonColor type before it is stored
            // on the base Color property.
            CommonColor customColor = new CommonColor(value);
            base.Color = customColor;
         }
      }
      /// <summary>
      /// Font
      /// </summary>
      [Browsable(false)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public new Font Font
      {
         get
         {
            return base.Font;
         }
         set
         {
            // Every assigned font is recreated in the form font family with its other settings
            // kept; a null value fails on value.Size.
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
         Visitor.GetVisitorForType<ColorPickerC>().Visit(this);
      }
   }
}
