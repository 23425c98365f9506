namespace AlleVia.Common.Controls.ColPick
{
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Drop-down list of the named colours, each row drawn with its swatch and localized name.
    /// </summary>
    public class ComboBoxColorPicker : BaseCombo
    {
        public ComboBoxColorPicker()
        {
            foreach (var pair in CommonColor.Colors)
            {
                if (pair.Key != CommonNamedColor.Invalid)
                    Items.Add(pair.Value);
            }
        }

        /// <summary>
        /// The chosen colour; a colour that is not in the list is added to it.
        /// </summary>
        public CommonColor Color
        {
            get { return SelectedItem is CommonColor ? (CommonColor)SelectedItem : CommonColor.Invalid; }
            set
            {
                int index = Items.IndexOf(value);
                if (index < 0)
                    index = Items.Add(value);
                SelectedIndex = index;
            }
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index >= 0)
            {
                CommonColor color = (CommonColor)Items[e.Index];
                Rectangle swatch = new Rectangle(e.Bounds.X + 2, e.Bounds.Y + 2, 20, e.Bounds.Height - 4);
                using (Brush brush = new SolidBrush((System.Drawing.Color)color))
                    e.Graphics.FillRectangle(brush, swatch);
                e.Graphics.DrawRectangle(Pens.Black, swatch);
                TextRenderer.DrawText(e.Graphics, CommonColorsHelper.GetName(color), e.Font,
                    new Point(swatch.Right + 4, e.Bounds.Y + 1), e.ForeColor);
            }
            e.DrawFocusRectangle();
        }
    }
}
