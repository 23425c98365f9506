// Stand-in for DotNetBar's editors (DevComponents.Editors): the integer input, built on NumericUpDown. Only what the
// project calls.
using System.Windows.Forms;

namespace DevComponents.Editors
{
    /// <summary>An integer input.</summary>
    public class IntegerInput : NumericUpDown
    {
        public IntegerInput() { Minimum = int.MinValue; Maximum = int.MaxValue; }

        public bool ThemeAware { get; set; }
        public new int Value { get { return (int)base.Value; } set { base.Value = value; } }
        public int MinValue { get { return (int)Minimum; } set { Minimum = value; } }
        public int MaxValue { get { return (int)Maximum; } set { Maximum = value; } }
        public bool IsInputReadOnly { get { return ReadOnly; } set { ReadOnly = value; } }
        public bool ShowUpDown { get; set; }
        public DevComponents.DotNetBar.ElementStyle BackgroundStyle { get; } = new DevComponents.DotNetBar.ElementStyle();
    }
}
