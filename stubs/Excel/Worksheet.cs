// Stand-in for Excel's Sheets collection and Worksheet: cell values by row and column, and formats kept as
// layers over cell blocks (so a whole-sheet format costs one entry).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace Excel
{
    internal struct CellKey
    {
        public readonly int Row, Col;
        public CellKey(int row, int col) { Row = row; Col = col; }
    }

    internal class Layer
    {
        public int R1, C1, R2, C2;
        public string Key;
        public object Value;
    }

    public class Sheets : IEnumerable
    {
        private readonly Workbook wb;
        private readonly List<Worksheet> list = new List<Worksheet>();
        private int created;

        internal Sheets(Workbook wb) { this.wb = wb; }

        public int Count { get { return list.Count; } }

        public Worksheet this[object Index]
        {
            get
            {
                string name = Index as string;
                if (name == null) return list[Convert.ToInt32(Index) - 1];
                Worksheet ws = list.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));
                if (ws == null) throw new COMException("Subscript out of range");
                return ws;
            }
        }

        /// <summary>Without Before or After the new sheet goes before the active one, as Excel does.</summary>
        public Worksheet Add(object Before = null, object After = null)
        {
            var ws = new Worksheet(wb, "Sheet" + (++created));
            Worksheet before = Before as Worksheet, after = After as Worksheet;
            int at = after != null ? list.IndexOf(after) + 1 : before != null ? list.IndexOf(before)
                : wb.ActiveSheet != null ? list.IndexOf(wb.ActiveSheet) : list.Count;
            list.Insert(Math.Max(0, at), ws);
            wb.ActiveSheet = ws;
            return ws;
        }

        internal void Remove(Worksheet ws)
        {
            list.Remove(ws);
            if (wb.ActiveSheet == ws) wb.ActiveSheet = list.FirstOrDefault();
        }

        public IEnumerator GetEnumerator() { return list.ToList().GetEnumerator(); }
    }

    public class Worksheet
    {
        internal const int MaxRows = 1048576, MaxCols = 16384;
        internal readonly Dictionary<CellKey, object> Values = new Dictionary<CellKey, object>();
        internal readonly List<Layer> Formats = new List<Layer>();
        internal readonly List<Range> Merged = new List<Range>();

        internal Worksheet(Workbook wb, string name) { Workbook = wb; Name = name; }

        internal Workbook Workbook { get; }
        public string Name { get; set; }
        public Range Cells { get { return new Range(this, 1, 1, MaxRows, MaxCols); } }

        /// <summary>An address such as "A1" or "A1:XFD1048576", or two corner ranges.</summary>
        public Range Range(object Cell1, object Cell2 = null)
        {
            Range a = Cell1 as Range ?? Excel.Range.Parse(this, (string)Cell1);
            Range b = Cell2 as Range;
            return b == null ? a : new Range(this, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2));
        }

        public Range Columns(object Index) { int c = Convert.ToInt32(Index); return new Range(this, 1, c, MaxRows, c); }
        public Range Rows(object Index) { int r = Convert.ToInt32(Index); return new Range(this, r, 1, r, MaxCols); }

        public void Activate()
        {
            Workbook.ActiveSheet = this;
            Workbook.Application.ActiveWorkbook = Workbook;
        }

        /// <summary>
        /// Even the only sheet is removed here, leaving the workbook with none, while Excel refuses
        /// to delete a workbook's last visible sheet.
        /// </summary>
        public void Delete() { Workbook.Sheets.Remove(this); }

        internal object GetFormat(int row, int col, string key)
        {
            for (int i = Formats.Count - 1; i >= 0; i--)
            {
                Layer l = Formats[i];
                if (l.Key == key && row >= l.R1 && row <= l.R2 && col >= l.C1 && col <= l.C2) return l.Value;
            }
            return null;
        }

        /// <summary>Moves the cells and formats at or after row/col by count (negative: removes that many first).</summary>
        internal void Shift(bool rows, int at, int count)
        {
            var moved = new Dictionary<CellKey, object>();
            foreach (var v in Values)
            {
                int p = rows ? v.Key.Row : v.Key.Col;
                if (p >= at && count < 0 && p < at - count) continue;
                if (p >= at) p += count;
                moved[rows ? new CellKey(p, v.Key.Col) : new CellKey(v.Key.Row, p)] = v.Value;
            }
            Values.Clear();
            foreach (var v in moved) Values[v.Key] = v.Value;
            // Only format blocks lying wholly at or after the insert point move. Blocks that run
            // to the last row or column do not move, and blocks spanning the point keep their
            // size. Formats on deleted cells stay, and merged ranges do not move, unlike Excel,
            // which shifts, resizes or drops them.
            foreach (Layer l in Formats)
            {
                if (rows && l.R1 >= at && l.R2 < MaxRows) { l.R1 += count; l.R2 += count; }
                if (!rows && l.C1 >= at && l.C2 < MaxCols) { l.C1 += count; l.C2 += count; }
            }
        }
    }
}
