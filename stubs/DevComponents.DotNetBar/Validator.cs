// Stand-in for DotNetBar (DevComponents.DotNetBar.Validator): the validator and the highlighter. Only what the
// project calls.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar.Validator
{
    public enum eHighlightColor { None, Red }

    /// <summary>A rule a control's value must keep.</summary>
    public abstract class ValidatorBase : Component { }

    /// <summary>Holds up to three validators per control.</summary>
    public class SuperValidator : Component
    {
        private readonly Dictionary<Control, ValidatorBase>[] _validators = { new Dictionary<Control, ValidatorBase>(), new Dictionary<Control, ValidatorBase>(), new Dictionary<Control, ValidatorBase>() };

        public Control ContainerControl { get; set; }
        public ErrorProvider ErrorProvider { get; set; }
        public Highlighter Highlighter { get; set; }
        public string LicenseKey { get; set; }

        /// <summary>
        /// No validator can be stored in this stub, so GetValidator1, 2 and 3 always give null,
        /// unlike DotNetBar, which returns the one set for the control.
        /// </summary>
        public ValidatorBase GetValidator1(Control c) { return Get(0, c); }
        public ValidatorBase GetValidator2(Control c) { return Get(1, c); }
        public ValidatorBase GetValidator3(Control c) { return Get(2, c); }

        private ValidatorBase Get(int i, Control c) { return _validators[i].TryGetValue(c, out ValidatorBase v) ? v : null; }
    }

    /// <summary>Draws a coloured frame around the controls given a highlight colour.</summary>
    public class Highlighter : Component
    {
        private readonly Dictionary<Control, eHighlightColor> _colors = new Dictionary<Control, eHighlightColor>();
        private readonly HashSet<Control> _hooked = new HashSet<Control>();

        public Control ContainerControl { get; set; }
        /// <summary>
        /// FocusHighlightColor is only stored, and the focused control gets no frame here, unlike
        /// DotNetBar's Highlighter.
        /// </summary>
        public eHighlightColor FocusHighlightColor { get; set; }
        public string LicenseKey { get; set; }

        public void SetHighlightColor(Control c, eHighlightColor color)
        {
            if (color == eHighlightColor.None) _colors.Remove(c); else _colors[c] = color;
            Control p = c.Parent;
            if (p == null) return;
            if (_hooked.Add(p)) p.Paint += PaintFrames;
            p.Invalidate();
        }

        private void PaintFrames(object sender, PaintEventArgs e)
        {
            foreach (var kv in _colors)
                if (kv.Key.Parent == sender && kv.Key.Visible)
                    using (var pen = new Pen(Color.FromName(kv.Value.ToString()), 2))
                        e.Graphics.DrawRectangle(pen, Rectangle.Inflate(kv.Key.Bounds, 1, 1));
        }
    }
}
