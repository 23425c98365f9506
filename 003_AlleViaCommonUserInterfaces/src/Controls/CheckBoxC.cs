/*
 * Checkbox that takes its look from Defaults when constructed and keeps the form font family
 * afterwards. Its ToolTipC text is stored locally and announced through ToolTipCChanged, and
 * Accept hands the control to the visitor returned for the CheckBoxC type.
 */
using System;
using System.ComponentModel;
using System.Drawing;

namespace AlleVia.Common.UserInterfaces.Controls
{
   /// <summary>
   /// Checkbox
   /// </summary>
   [ToolboxItem(true)]
   [Description("General checkbox for forms")]
   public class CheckBoxC : DevComponents.DotNetBar.Controls.CheckBoxX, IVisitable, IWithToolTip
   {
      /// <summary>
      /// Constructor
      /// </summary>
      public CheckBoxC()
         : base()
      {
         this.BackColor = Color.Transparent;
         this.Style = Defaults.DotNetBar_Button_Style;
         this.AutoSize = true;
         // Only the family changes; size, style, unit and GDI settings are copied from the current
         // font, and the assignment goes through the hiding Font setter below.
         if (this.Font.Name != Defaults.Style_FormFontName)
            this.Font = new Font(Defaults.Style_FormFontName, this.Font.Size, this.Font.Style, this.Font.Unit, this.Font.GdiCharSet, this.Font.GdiVerticalFont);
         // _tooltip starts as null, so this assignment counts as a change and raises
         // ToolTipCChanged once during construction.
         this.ToolTipC = "";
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
            // The change test uses the raw value before null becomes "", so assigning null while
            // the text is already "" still raises the event.
            bool _new = _tooltip != value;
            _tooltip = value;
            if (_tooltip == null) _tooltip = "";
            if (_new) OnToolTipCChanged(EventArgs.Empty);
         }
      }
      /// <summary>
      /// Autosize
      /// </summary>
      [Browsable(true)]
      [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
      [EditorBrowsable(EditorBrowsableState.Always)]
      [DefaultValue(true)]
      public override bool AutoSize
      {
         get
         {
            return base.AutoSize;
         }
         set
         {
            base.AutoSize = value;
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
            // Every font assigned through this type is rebuilt in the form font family, e.g. Arial
            // 12 bold becomes the Defaults family at 12 bold. A null value fails on value.Size,
            // and a base-type reference bypasses this hiding property.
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
         Visitor.GetVisitorForType<CheckBoxC>().Visit(this);
      }
   }
}
