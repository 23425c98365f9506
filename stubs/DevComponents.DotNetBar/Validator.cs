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
    public abstract class ValidatorBase : Component
    {
        public string ErrorMessage { get; set; }
        public eHighlightColor HighlightColor { get; set; } = eHighlightColor.Red;
        public abstract bool Validate(Control input);
    }

    /// <summary>Runs up to three validators per control; a failing one sets the error and the highlight of its control.</summary>
    public class SuperValidator : Component
    {
        private readonly Dictionary<Control, ValidatorBase>[] _validators = { new Dictionary<Control, ValidatorBase>(), new Dictionary<Control, ValidatorBase>(), new Dictionary<Control, ValidatorBase>() };

        public SuperValidator() { }
        public SuperValidator(IContainer container) { container?.Add(this); }

        public Control ContainerControl { get; set; }
        public ErrorProvider ErrorProvider { get; set; }
        public Highlighter Highlighter { get; set; }
        public string LicenseKey { get; set; }

        public ValidatorBase GetValidator1(Control c) { return Get(0, c); }
        public ValidatorBase GetValidator2(Control c) { return Get(1, c); }
        public ValidatorBase GetValidator3(Control c) { return Get(2, c); }
        public void SetValidator1(Control c, ValidatorBase v) { Set(0, c, v); }
        public void SetValidator2(Control c, ValidatorBase v) { Set(1, c, v); }
        public void SetValidator3(Control c, ValidatorBase v) { Set(2, c, v); }

        /// <summary>Validates every control; true when all validators pass.</summary>
        public bool Validate()
        {
            bool ok = true;
            var controls = new HashSet<Control>();
            foreach (var d in _validators) controls.UnionWith(d.Keys);
            foreach (Control c in controls)
            {
                ValidatorBase failed = null;
                foreach (var d in _validators)
                    if (d.TryGetValue(c, out ValidatorBase v) && !v.Validate(c)) { failed = v; break; }
                ErrorProvider?.SetError(c, failed?.ErrorMessage ?? "");
                Highlighter?.SetHighlightColor(c, failed?.HighlightColor ?? eHighlightColor.None);
                ok &= failed == null;
            }
            return ok;
        }

        private ValidatorBase Get(int i, Control c) { return _validators[i].TryGetValue(c, out ValidatorBase v) ? v : null; }
        private void Set(int i, Control c, ValidatorBase v) { if (v == null) _validators[i].Remove(c); else _validators[i][c] = v; }
    }

    /// <summary>Draws a coloured frame around the controls given a highlight colour.</summary>
    public class Highlighter : Component
    {
        private readonly Dictionary<Control, eHighlightColor> _colors = new Dictionary<Control, eHighlightColor>();
        private readonly HashSet<Control> _hooked = new HashSet<Control>();

        public Highlighter() { }
        public Highlighter(IContainer container) { container?.Add(this); }

        public Control ContainerControl { get; set; }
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
