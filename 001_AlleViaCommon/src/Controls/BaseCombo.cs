/*
 * Sets up a combo box as an owner-drawn, non-editable drop-down list with 15-pixel items.
 */
namespace AlleVia.Common.Controls
{
    using System.Windows.Forms;

    public class BaseCombo : System.Windows.Forms.ComboBox
    {
        public BaseCombo()
        {
            DropDownStyle = ComboBoxStyle.DropDownList;
            DrawMode = DrawMode.OwnerDrawFixed;
            FormattingEnabled = true;
            ItemHeight = 15;
        }
    }
}
