// Stand-in for Excel's Range (also a single cell) with its Font, Interior, Borders and Validation: values go to
// the worksheet's cells, formats to the worksheet's format layers.
using System;
using System.Linq;

namespace Excel
{
    public class Range
    {
        internal readonly Worksheet Sheet;
        internal readonly int R1, C1, R2, C2;

        internal Range(Worksheet sheet, int r1, int c1, int r2, int c2) { Sheet = sheet; R1 = r1; C1 = c1; R2 = r2; C2 = c2; }

        /// <summary>The cell at row/column relative to this range's first cell; setting it sets that cell's value.</summary>
        public object this[object RowIndex, object ColumnIndex]
        {
            get { int r = R1 + Convert.ToInt32(RowIndex) - 1, c = C1 + Convert.ToInt32(ColumnIndex) - 1; return new Range(Sheet, r, c, r, c); }
            set { ((Range)this[RowIndex, ColumnIndex]).Value = value; }
        }

        public object Value
        {
            // Only the first cell's value is read, even for a larger range, unlike Excel, which
            // gives a two-dimensional array for a multi-cell range.
            get { object v; return Sheet.Values.TryGetValue(new CellKey(R1, C1), out v) ? v : null; }
            set { ForEachCell((r, c) => Sheet.Values[new CellKey(r, c)] = value); }
        }

        public int Column { get { return C1; } }
        public string Address { get { return "$" + CellAddress(1, C1).TrimEnd('1') + "$" + R1 + (R2 > R1 || C2 > C1 ? ":$" + CellAddress(1, C2).TrimEnd('1') + "$" + R2 : ""); } }

        public object NumberFormat { get { return Get("NumberFormat") ?? "General"; } set { Set("NumberFormat", value); } }
        public object HorizontalAlignment { get { return Get("HorizontalAlignment") ?? 1; } set { Set("HorizontalAlignment", value); } }
        public object VerticalAlignment { set { Set("VerticalAlignment", value); } }
        public object ColumnWidth { get { return Get("ColumnWidth") ?? 8.43; } set { Set("ColumnWidth", value); } }
        public object RowHeight { get { return Get("RowHeight") ?? 15.0; } set { Set("RowHeight", value); } }
        public object Hidden { get { return Get("Hidden") ?? false; } set { Set("Hidden", value); } }

        public Font Font { get { return new Font(this); } }
        public Interior Interior { get { return new Interior(this); } }
        public Borders Borders { get { return new Borders(this, 0); } }
        public Validation Validation { get { return new Validation(this); } }
        public Range EntireRow { get { return new Range(Sheet, R1, 1, R2, Worksheet.MaxCols); } }
        public Range EntireColumn { get { return new Range(Sheet, 1, C1, Worksheet.MaxRows, C2); } }
        public Range MergeArea { get { return Sheet.Merged.FirstOrDefault(m => R1 >= m.R1 && R1 <= m.R2 && C1 >= m.C1 && C1 <= m.C2) ?? this; } }

        public void Merge() { Sheet.Merged.Add(this); }

        public void Select()
        {
            Sheet.Activate();
            Sheet.Workbook.Application.Selection = this;
        }

        public void Copy() { Sheet.Workbook.Application.Clipboard = this; }

        /// <summary>Pastes the copied range's values and formats with their top-left cell here.</summary>
        public void PasteSpecial()
        {
            Range src = Sheet.Workbook.Application.Clipboard;
            // With nothing copied, this stub silently does nothing, where Excel's PasteSpecial
            // raises an error.
            if (src == null) return;
            src.ForEachCell((r, c) => ((Range)this[r - src.R1 + 1, c - src.C1 + 1]).Value = ((Range)src[r - src.R1 + 1, c - src.C1 + 1]).Value);
            foreach (Layer l in src.Sheet.Formats.ToList())
                if (l.R1 >= src.R1 && l.R2 <= src.R2 && l.C1 >= src.C1 && l.C2 <= src.C2)
                    Sheet.Formats.Add(new Layer { R1 = l.R1 - src.R1 + R1, R2 = l.R2 - src.R1 + R1, C1 = l.C1 - src.C1 + C1, C2 = l.C2 - src.C1 + C1, Key = l.Key, Value = l.Value });
        }

        public void Clear()
        {
            foreach (CellKey k in Sheet.Values.Keys.Where(Contains).ToList()) Sheet.Values.Remove(k);
            // Format layers that reach past this range stay, so a format set on a wider area
            // survives, whereas Excel's Clear removes the formats of every cell in the range.
            Sheet.Formats.RemoveAll(l => l.R1 >= R1 && l.R2 <= R2 && l.C1 >= C1 && l.C2 <= C2);
        }

        /// <summary>On whole rows or columns: moves the cells at and after them down or right.</summary>
        public void Insert() { Shift(1); }

        /// <summary>On whole rows or columns: removes them and moves the rest up or left.</summary>
        public void Delete() { Shift(-1); }

        /// <summary>Columns take the width of their longest text; rows the height of their most lines.</summary>
        public void AutoFit()
        {
            var texts = Sheet.Values.Where(v => Contains(v.Key) && v.Value != null).Select(v => Convert.ToString(v.Value)).ToList();
            // Width counts characters plus one and height is 15 per line, where Excel measures the
            // rendered text in its font.
            if (R2 == Worksheet.MaxRows) ColumnWidth = texts.Count == 0 ? 8.43 : texts.Max(t => t.Split('\n').Max(s => s.Length)) + 1.0;
            else RowHeight = 15.0 * (texts.Count == 0 ? 1 : texts.Max(t => t.Split('\n').Length));
        }

        private void Shift(int sign)
        {
            // A range that is neither whole rows nor whole columns is left as it is, unlike Excel,
            // which shifts the neighbouring cells.
            if (C1 == 1 && C2 == Worksheet.MaxCols) Sheet.Shift(true, R1, sign * (R2 - R1 + 1));
            else if (R1 == 1 && R2 == Worksheet.MaxRows) Sheet.Shift(false, C1, sign * (C2 - C1 + 1));
        }

        private bool Contains(CellKey k) { return k.Row >= R1 && k.Row <= R2 && k.Col >= C1 && k.Col <= C2; }

        private void ForEachCell(Action<int, int> a)
        {
            for (int r = R1; r <= R2; r++) for (int c = C1; c <= C2; c++) a(r, c);
        }

        internal object Get(string key) { return Sheet.GetFormat(R1, C1, key); }
        internal void Set(string key, object value) { Sheet.Formats.Add(new Layer { R1 = R1, C1 = C1, R2 = R2, C2 = C2, Key = key, Value = value }); }

        internal static string CellAddress(int row, int col)
        {
            string s = "";
            for (; col > 0; col = (col - 1) / 26) s = (char)('A' + (col - 1) % 26) + s;
            return s + row;
        }

        internal static void ParseAddress(string a, out int row, out int col)
        {
            a = a.Replace("$", "").ToUpperInvariant();
            int i = 0;
            col = 0;
            for (; i < a.Length && char.IsLetter(a[i]); i++) col = col * 26 + a[i] - 'A' + 1;
            row = int.Parse(a.Substring(i));
        }

        internal static Range Parse(Worksheet ws, string address)
        {
            string[] p = address.Split(':');
            int r1, c1, r2, c2;
            ParseAddress(p[0], out r1, out c1);
            ParseAddress(p[p.Length - 1], out r2, out c2);
            return new Range(ws, r1, c1, r2, c2);
        }
    }

    public class Font
    {
        private readonly Range r;
        internal Font(Range r) { this.r = r; }
        public object Bold { get { return r.Get("Font.Bold") ?? false; } set { r.Set("Font.Bold", value); } }
        public object Italic { get { return r.Get("Font.Italic") ?? false; } set { r.Set("Font.Italic", value); } }
        public object ColorIndex { set { r.Set("Font.ColorIndex", value); } }
    }

    public class Interior
    {
        private readonly Range r;
        internal Interior(Range r) { this.r = r; }
        public object ColorIndex { set { r.Set("Interior.ColorIndex", value); } }
    }

    /// <summary>Edge 0 stands for all edges of the range.</summary>
    public class Borders
    {
        private readonly Range r;
        private readonly int edge;
        internal Borders(Range r, int edge) { this.r = r; this.edge = edge; }
        public Borders this[object Index] { get { return new Borders(r, Convert.ToInt32(Index)); } }
        public object LineStyle { set { r.Set("Borders" + edge + ".LineStyle", value); } }
        public object Weight { set { r.Set("Borders" + edge + ".Weight", value); } }
    }

    public class Validation
    {
        private readonly Range r;
        internal Validation(Range r) { this.r = r; }

        /// <summary>
        /// Like Clear, this keeps validation layers that reach past this range, whereas Excel
        /// removes validation from every cell in it.
        /// </summary>
        public void Delete() { r.Sheet.Formats.RemoveAll(l => l.Key.StartsWith("Validation.") && l.R1 >= r.R1 && l.R2 <= r.R2 && l.C1 >= r.C1 && l.C2 <= r.C2); }

        public void Add(object Type, object AlertStyle = null, object Operator = null, object Formula1 = null)
        {
            if (r.Get("Validation.Type") != null) throw new System.Runtime.InteropServices.COMException("Application-defined or object-defined error");
            r.Set("Validation.Type", Type);
        }

        public object IgnoreBlank { set { r.Set("Validation.IgnoreBlank", value); } }
        public object InCellDropdown { set { r.Set("Validation.InCellDropdown", value); } }
        public object InputTitle { set { r.Set("Validation.InputTitle", value); } }
        public object ErrorTitle { set { r.Set("Validation.ErrorTitle", value); } }
        public object InputMessage { set { r.Set("Validation.InputMessage", value); } }
        public object ErrorMessage { set { r.Set("Validation.ErrorMessage", value); } }
        public object ShowInput { set { r.Set("Validation.ShowInput", value); } }
        public object ShowError { set { r.Set("Validation.ShowError", value); } }
    }
}
