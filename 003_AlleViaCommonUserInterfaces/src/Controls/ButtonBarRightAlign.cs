/*
 * Lays out a single row of ButtonC children flush right, all sharing one height and one width that
 * grows from ButtMinWidth in ButtWidthMod steps until the widest visible caption fits.
 * RefreshButtonHeights is the shared entry point: it takes the button height from the panel's
 * current height and then calls RefreshButtonLayout, which measures the buttons and places them
 * from the right edge. The panel's Layout, SizeChanged and PaddingChanged events, and each child
 * button's size, text, visibility, tab order and image events, all route to it, so any relevant
 * change trigges a full relayout. The panel also shows child tooltips through the owning FormC and
 * clears button icons when Defaults.ShowButtonIcons is off.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

namespace AlleVia.Common.UserInterfaces.Controls
{
  [Description("Single line row of ButtonC controls. Buttons are automaticly aligned right and same size.")]
  [ToolboxItem(true)]
  public class ButtonBarRightAlign : Panel, IVisitable
  {

    private int _ButtMargin;
    [DefaultValue(6)]
    [Description("Space between two buttons")]
    [Category("Layout")]
    public int ButtMargin
    {
      get { return _ButtMargin; }
      set
      {
        _ButtMargin = value;
        RefreshButtonLayout(this, null);
      }
    }

    private int _ButtPadding;
    [DefaultValue(10)]
    [Description("Padding inside the button on each side of the content")]
    [Category("Layout")]
    public virtual int ButtPadding
    {
      get { return _ButtPadding; }
      set
      {
        _ButtPadding = value;
        RefreshButtonLayout(this, null);
      }
    }

    protected int _ButtHeight;
    [DefaultValue(23)]
    [Description("Fixed button height")]
    [Category("Layout")]
    public int ButtHeight
    {
      get { return _ButtHeight; }
      set
      {
        _ButtHeight = value;
        Size = new Size(Size.Width, _ButtHeight + Padding.Top + Padding.Bottom);
      }
    }

    private int _ButtMinWidth;
    [DefaultValue(48)]
    [Description("Button minimum width")]
    [Category("Layout")]
    public int ButtMinWidth
    {
      get { return _ButtMinWidth; }
      set
      {
        _ButtMinWidth = value;
        RefreshButtonLayout(this, null);
      }
    }

    private int _ButtWidthMod;
    [DefaultValue(20)]
    [Description("Step in growing button width. Buttons width is allways ButtMinWidth + k*ButtWidthMod.")]
    [Category("Layout")]
    public int ButtWidthMod
    {
      get { return _ButtWidthMod; }
      set
      {
        _ButtWidthMod = value;
        RefreshButtonLayout(this, null);
      }
    }

    [DefaultValue("")]
    public override string Text
    {
      get { return base.Text; }
      // Any assigned value is discarded, so the panel's text stays empty.
      set { base.Text = ""; }
    }

    public ButtonBarRightAlign()
      : base()
    {
      // Handlers are attached before the property defaults are set, so each setter below already
      // runs a layout pass.
      Layout += RefreshButtonHeights;
      SizeChanged += RefreshButtonHeights;
      PaddingChanged += RefreshButtonHeights;
      ButtMargin = 6;
      ButtHeight = 23;
      ButtMinWidth = 48;
      ButtWidthMod = 20;
      ButtPadding = 3;
      BackColor = Color.Transparent;
      BorderStyle = System.Windows.Forms.BorderStyle.None;
      Text = string.Empty;
    }

    public virtual void Accept(IVisitor Visitor)
    {
      // Visits this bar first, then passes the visitor on to every child control.
      Visitor.GetVisitorForType<ButtonBarRightAlign>().Visit(this);
      foreach (Control c in Controls)
        (c as IVisitable).Accept(Visitor);
    }

    protected override void OnMouseMove(MouseEventArgs e)
    {
      base.OnMouseMove(e);
      FormC f = FindForm() as FormC;
      if (f == null) return;

      // Only children implementing IWithToolTip show a tooltip; moving onto an empty area or
      // another kind of child hides any visible one.
      IWithToolTip ch = GetChildAtPoint(e.Location) as IWithToolTip;
      if (ch != null)
      {
        if (!string.IsNullOrWhiteSpace(ch.ToolTipC) && (ch as Control).Visible &&
          !f.ttToolTip.IsTooltipVisible)
        {
          f.ttToolTip.CheckTooltipPosition = false;
          f.ttToolTip.PositionBelowControl = false;
          f.ttToolTip.ShowTooltip((ch as Control));
        }
      }
      else if (f.ttToolTip.IsTooltipVisible)
        f.ttToolTip.HideTooltip();
    }

    protected virtual void RefreshButtonHeights(object sender, EventArgs e)
    {
      if (Disposing) return;
      // If the panel was resized from outside, the button height follows it, so the panel height
      // is the source of truth; the ButtHeight setter works the other way by resizing the panel.
      if (Size.Height != _ButtHeight + Padding.Top + Padding.Bottom)
      {
        _ButtHeight = Size.Height - Padding.Top - Padding.Bottom;
      }
      RefreshButtonLayout(sender, e);
    }

    protected void RefreshButtonLayout(object sender, EventArgs e)
    {
      var ctrlList = new List<ButtonC>();
      // One width is shared by every button and is never reset per button, so it ends at the size
      // the widest caption needs.
      var ButtonWidth = _ButtMinWidth;

      foreach (Control c in Controls)
      {
        var b = c as ButtonC;
        if (b != null)
          using (Graphics g = b.CreateGraphics())
          {
            ctrlList.Add(b);
            if (b.Visible)
            {
              SizeF size = g.MeasureString(b.Text, b.Font);
              if (b.Image != null) size.Width += b.Image.Width + b.ImageTextSpacing;
              if (b.SubItems.Count > 0) size.Width += 10;
              // Example with min 48, step 20, padding 3 and a measured width of 70: 76 is needed,
              // so the width goes 48, 68, 88. Buttons with empty text never widen the row, and
              // Math.Max keeps a zero or negative step from looping forever.
              while (ButtonWidth < size.Width + (2 * _ButtPadding) && b.Text != "")
              {
                ButtonWidth += Math.Max(_ButtWidthMod, 1);
              }
              b.AutoSize = false;
            }
          }
      }
      // Sorted by descending TabIndex because placement starts at the right edge, so reading left
      // to right the buttons follow ascending tab order.
      ctrlList.Sort((ButtonC a, ButtonC b) => { return b.TabIndex.CompareTo(a.TabIndex); });
      int aktRight = Size.Width - Padding.Right;

      foreach (ButtonC b in ctrlList)
        if (b.Visible)
        {
          b.Location = new Point(aktRight - ButtonWidth, Padding.Top);
          b.Margin = new Padding(0);
          b.Size = new Size(ButtonWidth, _ButtHeight);
          aktRight -= (ButtonWidth + _ButtMargin);
        }
      // A negative aktRight means the buttons overflowed the left edge; the panel grows by that
      // amount and moves left by the same amount, keeping its right edge in place. The figure
      // includes the margin subtracted after the last button.
      if (AutoSize && aktRight < 0)
      {
        Size = new Size(Size.Width - aktRight, _ButtHeight + Padding.Top + Padding.Bottom);
        Location = new Point(Location.X + aktRight, Location.Y);
      }
    }

    protected void RefreshButtonIcons()
    {
      // Only buttons with text lose their image, so icon-only buttons stay usable.
      if (!Defaults.ShowButtonIcons)
      {

        foreach (Control c in Controls)
        {
          if (c is AlleVia.Common.UserInterfaces.Controls.ButtonC && !string.IsNullOrWhiteSpace(c.Text))
            ((AlleVia.Common.UserInterfaces.Controls.ButtonC)c).Image = null;

        }
      }
    }

    protected override void OnControlAdded(ControlEventArgs e)
    {
      base.OnControlAdded(e);
      if (e.Control is AlleVia.Common.UserInterfaces.Controls.ButtonC)
      {
        // These subscriptions make changes on the button relayout the whole row; they are removed
        // again in OnControlRemoved.
        e.Control.SizeChanged += RefreshButtonHeights;
        e.Control.TextChanged += RefreshButtonHeights;
        e.Control.VisibleChanged += RefreshButtonHeights;
        e.Control.TabIndexChanged += RefreshButtonHeights;
        ((AlleVia.Common.UserInterfaces.Controls.ButtonC)e.Control).ImageChanged += RefreshButtonHeights;
        ((AlleVia.Common.UserInterfaces.Controls.ButtonC)e.Control).ImageTextSpacingChanged += RefreshButtonHeights;
        e.Control.Margin = new Padding(0);
        RefreshButtonHeights(this, e);
      }
    }

    protected override void OnControlRemoved(ControlEventArgs e)
    {
      base.OnControlRemoved(e);
      if (!(e.Control is AlleVia.Common.UserInterfaces.Controls.ButtonC)) return;
      e.Control.SizeChanged -= RefreshButtonHeights;
      e.Control.TextChanged -= RefreshButtonHeights;
      e.Control.VisibleChanged -= RefreshButtonHeights;
      e.Control.TabIndexChanged -= RefreshButtonHeights;
      ((AlleVia.Common.UserInterfaces.Controls.ButtonC)e.Control).ImageChanged -= RefreshButtonHeights;
      ((AlleVia.Common.UserInterfaces.Controls.ButtonC)e.Control).ImageTextSpacingChanged -= RefreshButtonHeights;
      // Laying out again after removal lets the remaining buttons close the gap and the shared
      // width shrink.
      RefreshButtonHeights(this, e);
    }

    private void InitializeComponent()
    {
      this.SuspendLayout();
      this.ResumeLayout(false);
    }

    protected override void OnCreateControl()
    {
      base.OnCreateControl();
      // Run when the control is created so icons are stripped from buttons added earlier, for
      // example by the designer.
      RefreshButtonIcons();
    }
  }

}
