// Stand-in for the ComponentOne C1FlexGrid library (C1.Win.C1FlexGrid): cell styles.
// A style defines only what was set on it; the rest comes from the style it is based on, and
// finally from the grid's Normal style (whose defaults are the grid's own font and colours).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Text;

namespace C1.Win.C1FlexGrid
{
    public class CellStyle
    {
        internal CellStyleCollection owner;
        internal CellStyle basedOn;
        Color? back, fore;
        Font font;
        TextAlignEnum? textAlign;
        ImageAlignEnum? imageAlign;
        Type dataType;
        string format, comboList;

        internal CellStyle(CellStyleCollection owner, string name, CellStyle basedOn)
        {
            this.owner = owner; Name = name; this.basedOn = basedOn;
            Border = new CellBorder(this);
        }

        public string Name { get; }
        public CellBorder Border { get; }

        CellStyle Parent => basedOn ?? (this == owner.Normal ? null : owner.Normal);

        public Color BackColor { get => back ?? Parent?.BackColor ?? owner.DefaultBack; set => back = value; }
        public Color ForeColor { get => fore ?? Parent?.ForeColor ?? owner.DefaultFore; set => fore = value; }
        public Font Font { get => font ?? Parent?.Font ?? owner.DefaultFont; set => font = value; }
        public TextAlignEnum TextAlign { get => textAlign ?? Parent?.TextAlign ?? TextAlignEnum.GeneralCenter; set => textAlign = value; }
        public ImageAlignEnum ImageAlign { get => imageAlign ?? Parent?.ImageAlign ?? ImageAlignEnum.LeftCenter; set => imageAlign = value; }
        public Type DataType { get => dataType ?? Parent?.DataType; set => dataType = value; }
        public string Format { get => format ?? Parent?.Format ?? ""; set => format = value; }
        public string ComboList { get => comboList ?? Parent?.ComboList ?? ""; set => comboList = value; }

        internal CellBorder ParentBorder => Parent?.Border;

        internal void Parse(string def)
        {
            foreach (string item in def.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int colon = item.IndexOf(':');
                if (colon < 0) continue;
                string key = item.Substring(0, colon).Trim(), val = item.Substring(colon + 1).Trim();
                switch (key)
                {
                    case "BackColor": BackColor = ParseColor(val); break;
                    case "ForeColor": ForeColor = ParseColor(val); break;
                    case "Font": Font = (Font)new FontConverter().ConvertFromInvariantString(val); break;
                    case "TextAlign": TextAlign = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), val); break;
                    case "ImageAlign": ImageAlign = (ImageAlignEnum)Enum.Parse(typeof(ImageAlignEnum), val); break;
                    case "Format": Format = val; break;
                    case "Border":
                        string[] p = val.Split(',');
                        Border.Style = (BorderStyleEnum)Enum.Parse(typeof(BorderStyleEnum), p[0]);
                        if (p.Length > 1) Border.Width = int.Parse(p[1], CultureInfo.InvariantCulture);
                        if (p.Length > 2) Border.Color = ParseColor(p[2]);
                        if (p.Length > 3) Border.Direction = (BorderDirEnum)Enum.Parse(typeof(BorderDirEnum), p[3]);
                        break;
                }
            }
        }

        static Color ParseColor(string s) => (Color)new ColorConverter().ConvertFromInvariantString(s);

        /// <summary>
        /// Build writes only BackColor, ForeColor, Font, TextAlign and Border. An ImageAlign or
        /// Format that Parse read is therefore lost when the collection is turned back into a
        /// string, while C1FlexGrid's own style strings keep those elements as well.
        /// </summary>
        internal string Build()
        {
            var sb = new StringBuilder(Name).Append('{');
            var cc = new ColorConverter();
            if (back.HasValue) sb.Append("BackColor:").Append(cc.ConvertToInvariantString(back.Value)).Append(';');
            if (fore.HasValue) sb.Append("ForeColor:").Append(cc.ConvertToInvariantString(fore.Value)).Append(';');
            if (font != null) sb.Append("Font:").Append(new FontConverter().ConvertToInvariantString(font)).Append(';');
            if (textAlign.HasValue) sb.Append("TextAlign:").Append(textAlign.Value).Append(';');
            if (Border.IsSet) sb.Append("Border:").Append(Border.Style).Append(',').Append(Border.Width).Append(',')
                .Append(cc.ConvertToInvariantString(Border.Color)).Append(',').Append(Border.Direction).Append(';');
            return sb.Append('}').ToString();
        }
    }

    /// <summary>The lines drawn on the right and/or bottom edge of a cell.</summary>
    public class CellBorder
    {
        readonly CellStyle style;
        BorderStyleEnum? kind; int? width; Color? color; BorderDirEnum? dir;
        internal CellBorder(CellStyle style) { this.style = style; }
        internal bool IsSet => kind.HasValue || width.HasValue || color.HasValue || dir.HasValue;
        public BorderStyleEnum Style { get => kind ?? style.ParentBorder?.Style ?? BorderStyleEnum.Flat; set => kind = value; }
        public int Width { get => width ?? style.ParentBorder?.Width ?? 1; set => width = value; }
        public Color Color { get => color ?? style.ParentBorder?.Color ?? SystemColors.Control; set => color = value; }
        public BorderDirEnum Direction { get => dir ?? style.ParentBorder?.Direction ?? BorderDirEnum.Both; set => dir = value; }
    }

    /// <summary>
    /// The named styles of a grid. The string form holds entries "Name{Key:Value;...}" separated by
    /// tab characters, with the keys BackColor, ForeColor, Font, TextAlign, ImageAlign, Format and
    /// Border ("Flat,1,ControlDark,Both").
    /// </summary>
    public class CellStyleCollection
    {
        internal C1FlexGrid grid;
        readonly Dictionary<string, CellStyle> styles = new Dictionary<string, CellStyle>();
        readonly List<CellStyle> order = new List<CellStyle>();

        public CellStyleCollection(string styleInfo) : this() { Parse(styleInfo); }

        internal CellStyleCollection()
        {
            Normal = Add("Normal", null);
            Alternate = Add("Alternate");
            Fixed = Add("Fixed");
            Fixed.BackColor = SystemColors.Control;
            Fixed.ForeColor = SystemColors.ControlText;
            Fixed.Border.Color = SystemColors.ControlDark;
            Highlight = Add("Highlight");
            Highlight.BackColor = SystemColors.Highlight;
            Highlight.ForeColor = SystemColors.HighlightText;
            EmptyArea = Add("EmptyArea");
            EmptyArea.BackColor = SystemColors.AppWorkspace;
        }

        internal Color DefaultBack => grid?.BackColor ?? SystemColors.Window;
        internal Color DefaultFore => grid?.ForeColor ?? SystemColors.WindowText;
        internal Font DefaultFont => grid?.Font ?? System.Windows.Forms.Control.DefaultFont;

        public CellStyle Normal { get; }
        public CellStyle Alternate { get; }
        public CellStyle Fixed { get; }
        public CellStyle Highlight { get; }
        public CellStyle EmptyArea { get; }

        public int Count => order.Count;

        /// <summary>Null when no style has this name.</summary>
        public CellStyle this[string name]
        {
            get
            {
                if (name != null && styles.TryGetValue(name, out var s)) return s;
                return null;
            }
        }

        public bool Contains(string name) => name != null && styles.ContainsKey(name);

        /// <summary>Adds a style based on Normal; an existing style of that name is returned as it is.</summary>
        public CellStyle Add(string name) => Add(name, Normal);

        /// <summary>Adds a style based on another one; what the new style does not set comes from that style.</summary>
        public CellStyle Add(string name, CellStyle basedOn)
        {
            if (styles.TryGetValue(name, out var s)) return s;
            s = new CellStyle(this, name, basedOn);
            styles.Add(name, s);
            order.Add(s);
            grid?.Invalidate();
            return s;
        }

        internal void Parse(string styleInfo)
        {
            if (string.IsNullOrEmpty(styleInfo)) return;
            foreach (string entry in styleInfo.Split(new[] { '\t' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int open = entry.IndexOf('{');
                if (open <= 0) continue;
                string name = entry.Substring(0, open).Trim();
                Add(name).Parse(entry.Substring(open + 1).TrimEnd('}'));
            }
        }

        public override string ToString()
        {
            var sb = new StringBuilder();
            foreach (CellStyle s in order) sb.Append(s.Build()).Append('\t');
            return sb.ToString();
        }
    }
}
