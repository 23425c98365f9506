// Stand-in for the ComponentOne C1FlexGrid library (C1.Win.C1FlexGrid): the grid control itself,
// built on DataGridView. The grid keeps its own rows, columns, cell values and styles; the
// DataGridView underneath only lays the cells out, scrolls and hit-tests them, and every cell is
// painted here from the grid's own model. Fixed (header) rows and columns are ordinary rows and
// columns at the start, frozen in the DataGridView. Editing uses an editor control laid over the
// cell (a TextBox, a ComboBox for a ComboList, or the column's own Editor).
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    /// <summary>
    /// This stub derives from DataGridView, so DataGridView members such as CurrentCell and
    /// ColumnCount are also reachable on it. C1FlexGrid instead derives from ComponentOne's own
    /// C1FlexGridBase.
    /// </summary>
    public class C1FlexGrid : DataGridView
    {
        readonly RowCollection rows;
        readonly ColumnCollection cols;
        readonly GridTree tree;
        CellStyleCollection styles;
        int row = -1, col = -1, rowSel = -1, colSel = -1, mouseRow = -1, mouseCol = -1;
        bool redraw = true, dirty, syncing, allowEditing = true;
        object dataSource;
        IList list;
        Control editor;
        int editRow = -1, editCol = -1;
        int resizeCol = -1, resizeX, resizeWidth;
        bool sizingCursor;
        string comboList = "";

        public C1FlexGrid()
        {
            rows = new RowCollection(this);
            cols = new ColumnCollection(this);
            tree = new GridTree(this);
            styles = new CellStyleCollection { grid = this };
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            AllowUserToResizeRows = false;
            AllowUserToResizeColumns = false;
            ColumnHeadersVisible = false;
            RowHeadersVisible = false;
            EditMode = DataGridViewEditMode.EditProgrammatically;
            ReadOnly = true;
            MultiSelect = false;
            CellBorderStyle = DataGridViewCellBorderStyle.None;
            StandardTab = true;
            BackColor = SystemColors.Window;
            redraw = false;
            rows.Count = 50;
            cols.Count = 10;
            Redraw = true;
        }

        #region Layout: rows, columns, styles, tree
        public new RowCollection Rows => rows;
        public ColumnCollection Cols => cols;
        public GridTree Tree => tree;

        public CellStyleCollection Styles
        {
            get => styles;
            set { styles = value ?? new CellStyleCollection(); styles.grid = this; Invalidate(); }
        }

        /// <summary>The styles in their string form ("Name{Key:Value;}" entries separated by tabs).</summary>
        public string StyleInfo
        {
            get => styles.ToString();
            set => styles.Parse(value);
        }

        /// <summary>
        /// The columns in string form: "count,fixed,...,Columns:" and then "index{Key:Value;...}"
        /// entries separated by tabs, with the keys Name, Caption, Width, Visible, DataType and TextAlign.
        /// </summary>
        public string ColumnInfo
        {
            get
            {
                var sb = new System.Text.StringBuilder().Append(cols.Count).Append(',').Append(cols.Fixed).Append(",0,0,0,0,Columns:");
                foreach (Column c in cols)
                    sb.Append(c.Index).Append("{Name:\"").Append(c.Name).Append("\";Caption:\"").Append(c.Caption)
                      .Append("\";Width:").Append(c.Width).Append(";Visible:").Append(c.Visible).Append(";}\t");
                return sb.ToString();
            }
            set
            {
                if (string.IsNullOrEmpty(value)) return;
                int colon = value.IndexOf("Columns:", StringComparison.Ordinal);
                string[] head = (colon < 0 ? value : value.Substring(0, colon)).Split(',');
                bool old = redraw;
                redraw = false;
                cols.Count = int.Parse(head[0], CultureInfo.InvariantCulture);
                cols.Fixed = int.Parse(head[1], CultureInfo.InvariantCulture);
                if (colon >= 0)
                    foreach (string entry in value.Substring(colon + 8).Split(new[] { '\t' }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        int open = entry.IndexOf('{');
                        Column c = cols[int.Parse(entry.Substring(0, open), CultureInfo.InvariantCulture)];
                        foreach (string item in entry.Substring(open + 1).TrimEnd('}').Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                        {
                            int sep = item.IndexOf(':');
                            string key = item.Substring(0, sep), val = item.Substring(sep + 1).Trim('"');
                            switch (key)
                            {
                                case "Name": c.Name = val; break;
                                case "Caption": c.Caption = val; break;
                                case "Width": c.Width = int.Parse(val, CultureInfo.InvariantCulture); break;
                                case "Visible": c.Visible = bool.Parse(val); break;
                                case "DataType": c.DataType = Type.GetType(val); break;
                                case "TextAlign": c.StyleNew.TextAlign = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), val); break;
                            }
                        }
                    }
                Redraw = old;
            }
        }

        /// <summary>Resizes the columns to their contents when data is bound.</summary>
        public bool AutoResize { get; set; }

        /// <summary>While false, changes are kept but neither laid out nor painted.</summary>
        public bool Redraw
        {
            get => redraw;
            set { redraw = value; if (value) { if (dirty) SyncGrid(); else Invalidate(); } }
        }

        public void BeginInit() => ((ISupportInitialize)this).BeginInit();
        public void EndInit() => ((ISupportInitialize)this).EndInit();

        public new Util.BaseControls.BorderStyleEnum BorderStyle
        {
            get => (Util.BaseControls.BorderStyleEnum)(int)base.BorderStyle;
            set => base.BorderStyle = (BorderStyle)(int)value;
        }

        /// <summary>The languages of the grid's own texts.</summary>
        public C1.Util.Localization.Language Language { get; set; }
        public bool ExtendLastCol { get; set; }
        public bool AllowEditing { get => allowEditing; set => allowEditing = value; }
        public AllowSortingEnum AllowSorting { get; set; } = AllowSortingEnum.SingleColumn;
        /// <summary>
        /// In this stub, AllowDragging, AllowMerging, AllowAddNew, AllowDelete and AutoClipboard
        /// are only stored and change nothing. In C1FlexGrid they let the user drag rows or
        /// columns, merge cells of equal content, add rows through a new-row template, delete rows
        /// with the Delete key and use the clipboard keys.
        /// </summary>
        public AllowDraggingEnum AllowDragging { get; set; }
        public AllowMergingEnum AllowMerging { get; set; }
        public bool AllowAddNew { get; set; }
        public bool AllowDelete { get; set; }
        public bool AutoClipboard { get; set; }
        public new SelectionModeEnum SelectionMode { get; set; }
        public FocusRectEnum FocusRect { get; set; } = FocusRectEnum.Light;
        public HighLightEnum HighLight { get; set; }
        public ShowButtonsEnum ShowButtons { get; set; }
        public Image CellButtonImage { get; set; }
        /// <summary>
        /// KeyActionTab, ShowSort and ShowSortPosition are only stored here: the stub draws no sort
        /// glyph in the header and never reads KeyActionTab. C1FlexGrid shows the glyph and uses
        /// KeyActionTab to decide what Tab does.
        /// </summary>
        public KeyActionEnum KeyActionTab { get; set; }
        public bool ShowSort { get; set; } = true;
        public ShowSortPositionEnum ShowSortPosition { get; set; }
        public EditFlags EditOptions { get; set; } = EditFlags.All;

        /// <summary>The scroll bars that are showing now.</summary>
        public ScrollBars ScrollBarsVisible =>
            (VerticalScrollBar.Visible ? ScrollBars.Vertical : ScrollBars.None) | (HorizontalScrollBar.Visible ? ScrollBars.Horizontal : ScrollBars.None);

        internal void ItemRemoved(RowColCollection coll, RowCol item, int index)
        {
            if (coll == cols) foreach (Row r in rows) { r.data.Remove((Column)item); r.cellStyles?.Remove((Column)item); r.images?.Remove((Column)item); }
            if (coll == rows && row >= rows.Count) row = rowSel = rows.Count - 1;
            if (coll == cols && col >= cols.Count) col = colSel = cols.Count - 1;
        }

        /// <summary>Lays the DataGridView out after the model (unless Redraw is off).</summary>
        internal void SyncGrid()
        {
            if (cols == null) return;
            if (!redraw || syncing) { dirty = true; return; }
            dirty = false;
            syncing = true;
            try
            {
                try { CurrentCell = null; } catch (InvalidOperationException) { }
                int nc = cols.Count, nr = nc == 0 ? 0 : rows.Count;
                if (base.ColumnCount != nc) { if (nc == 0) base.Rows.Clear(); base.ColumnCount = nc; }
                if (base.RowCount != nr) { if (nr == 0) base.Rows.Clear(); else base.RowCount = nr; }
                for (int c = 0; c < nc; c++)
                {
                    DataGridViewColumn dc = Columns[c];
                    dc.MinimumWidth = 2;
                    dc.SortMode = DataGridViewColumnSortMode.NotSortable;
                    if (dc.Frozen != c < cols.Fixed) dc.Frozen = c < cols.Fixed;
                    if (dc.Visible != cols[c].visible) dc.Visible = cols[c].visible;
                }
                SyncWidths();
                int minH = Math.Max(rows.MinSize, 2);
                for (int r = 0; r < nr; r++)
                {
                    DataGridViewRow dr = base.Rows[r];
                    dr.MinimumHeight = 2;
                    int h = Math.Max(rows[r].HeightDisplay, minH);
                    if (dr.Height != h) dr.Height = h;
                    if (dr.Frozen != r < rows.Fixed) dr.Frozen = r < rows.Fixed;
                    if (dr.Visible != rows[r].visible) dr.Visible = rows[r].visible;
                }
            }
            finally { syncing = false; }
            BackgroundColor = styles.EmptyArea.BackColor;
            ApplyCurrent();
            Invalidate();
        }

        void SyncWidths()
        {
            int last = -1, others = 0;
            for (int c = 0; c < Math.Min(cols.Count, ColumnCount); c++)
            {
                if (!cols[c].visible) continue;
                if (last >= 0) others += cols[last].WidthDisplay;
                last = c;
                int w = Math.Max(cols[c].WidthDisplay, 2);
                if (Columns[c].Width != w) Columns[c].Width = w;
            }
            if (ExtendLastCol && last >= 0 && ClientSize.Width - others > cols[last].WidthDisplay)
                Columns[last].Width = ClientSize.Width - others;
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            SyncGrid();
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            if (cols != null && !dirty && !syncing && ColumnCount == cols.Count) SyncWidths();
        }

        /// <summary>Puts the DataGridView's current cell on the grid's Row and Col.</summary>
        void ApplyCurrent()
        {
            if (dirty || syncing) return;
            syncing = true;
            try
            {
                bool ok = row >= 0 && col >= 0 && row < RowCount && col < ColumnCount && base.Rows[row].Visible && Columns[col].Visible;
                DataGridViewCell target = ok ? base[col, row] : null;
                if (CurrentCell != target) CurrentCell = target;
            }
            catch (InvalidOperationException) { }
            finally { syncing = false; }
        }

        protected override void OnCurrentCellChanged(EventArgs e)
        {
            base.OnCurrentCellChanged(e);
            if (syncing || cols == null) return;
            Point a = CurrentCellAddress;
            if (a.X < 0 || a.Y < 0 || a.Y >= rows.Count || a.X >= cols.Count) return;
            if (a.Y < rows.Fixed || a.X < cols.Fixed)
            {
                if (IsHandleCreated) BeginInvoke((Action)ApplyCurrent);
                return;
            }
            SetSelection(a.Y, a.X, a.Y, a.X);
        }

        /// <summary>Shows or hides the rows under a node after it is collapsed or expanded.</summary>
        internal void ShowChildren(Row node)
        {
            var hidden = new System.Collections.Generic.List<Fold>();
            hidden.Add(new Fold(node.level, node.collapsed));
            for (int i = node.index + 1; i < rows.Count; i++)
            {
                Row r = rows[i];
                int lv = r.isNode ? r.level : int.MaxValue;
                if (r.isNode && lv <= node.level) break;
                while (hidden.Count > 1 && hidden[hidden.Count - 1].Level >= lv) hidden.RemoveAt(hidden.Count - 1);
                r.visible = !hidden.Exists(h => h.Collapsed);
                if (r.isNode) hidden.Add(new Fold(lv, r.collapsed));
            }
            SyncGrid();
        }

        struct Fold
        {
            public readonly int Level; public readonly bool Collapsed;
            public Fold(int level, bool collapsed) { Level = level; Collapsed = collapsed; }
        }

        public void Clear() => Clear(ClearFlags.All);

        public void Clear(ClearFlags flags)
        {
            foreach (Row r in rows)
            {
                if ((flags & ClearFlags.Content) != 0) foreach (Column c in cols) if (!r.bound || c.pd == null) r.data.Remove(c);
                if ((flags & ClearFlags.Style) != 0) { r.cellStyles = null; r.Style = null; }
                if ((flags & ClearFlags.UserData) != 0) r.UserData = null;
            }
            Invalidate();
        }

        /// <summary>Adds an unbound row whose cells, from column 0 on, take the tab-separated parts of the text.</summary>
        public void AddItem(string item)
        {
            Row r = rows.Add();
            string[] parts = item.Split('\t');
            for (int c = 0; c < parts.Length && c < cols.Count; c++) this[r.Index, c] = parts[c];
        }

        public virtual void AutoSizeCol(int col)
        {
            int w = 0;
            for (int r = 0; r < rows.Count; r++)
                if (rows[r].visible)
                    w = Math.Max(w, TextRenderer.MeasureText(GetDataDisplay(r, col), GetCellStyleDisplay(r, col).Font).Width + 6 + TreeIndent(r, col));
            cols[col].Width = w;
        }

        public void AutoSizeCols()
        {
            for (int c = 0; c < cols.Count; c++) AutoSizeCol(c);
        }
        #endregion

        #region Data binding
        /// <summary>
        /// A DataTable, DataView or other list. Each of its columns becomes a grid column (after the
        /// fixed ones) named like the data column, and each item a row after the fixed rows; cells of
        /// those rows read and write the items. The grid follows the list's changes.
        /// </summary>
        public new object DataSource
        {
            get => dataSource;
            set
            {
                if (list is IBindingList old) old.ListChanged -= OnListChanged;
                dataSource = value;
                list = value as IList ?? (value as IListSource)?.GetList();
                if (list is IBindingList bl) bl.ListChanged += OnListChanged;
                BindColumns();
            }
        }

        internal object ItemOf(Row r) => list[r.dataIndex];

        void BindColumns()
        {
            bool old = redraw;
            redraw = false;
            foreach (Row r in rows) r.bound = false;
            cols.Count = cols.Fixed;
            rows.Count = rows.Fixed;
            if (list != null)
            {
                PropertyDescriptorCollection props = list is ITypedList tl ? tl.GetItemProperties(null)
                    : list.Count > 0 ? TypeDescriptor.GetProperties(list[0]) : new PropertyDescriptorCollection(null);
                foreach (PropertyDescriptor pd in props)
                {
                    Column c = cols.Add();
                    c.pd = pd;
                    c.Name = pd.Name;
                    c.Caption = pd.DisplayName;
                    c.DataType = pd.PropertyType;
                }
                BindRows();
                if (AutoResize) AutoSizeCols();
            }
            Redraw = old;
        }

        /// <summary>Gives the rows after the fixed ones the list's items in list order.</summary>
        void BindRows()
        {
            rows.Count = rows.Fixed + list.Count;
            for (int i = rows.Fixed; i < rows.Count; i++) { rows[i].bound = true; rows[i].dataIndex = i - rows.Fixed; }
        }

        void OnListChanged(object sender, ListChangedEventArgs e)
        {
            switch (e.ListChangedType)
            {
                case ListChangedType.ItemAdded:
                    rows.InsertItem(rows.Fixed + e.NewIndex, new Row());
                    BindRows();
                    break;
                case ListChangedType.ItemDeleted:
                    rows.RemoveItem(rows.Fixed + e.NewIndex);
                    BindRows();
                    break;
                case ListChangedType.ItemMoved:
                    rows.Move(rows.Fixed + e.OldIndex, rows.Fixed + e.NewIndex);
                    BindRows();
                    break;
                case ListChangedType.PropertyDescriptorAdded:
                case ListChangedType.PropertyDescriptorDeleted:
                case ListChangedType.PropertyDescriptorChanged:
                    BindColumns();
                    return;
                case ListChangedType.Reset:
                    BindRows();
                    break;
            }
            SyncGrid();
        }
        #endregion

        #region Cells
        public new object this[int row, int col]
        {
            get => rows[row].GetValue(cols[col]);
            set { rows[row].SetValue(cols[col], value); InvalidateGridCell(row, col); }
        }

        public object this[int row, string colName]
        {
            get => this[row, cols[colName].Index];
            set => this[row, cols[colName].Index] = value;
        }

        /// <summary>The cell's value as text, formatted with its style's Format.</summary>
        public string GetDataDisplay(int row, int col)
        {
            object v = this[row, col];
            string format = GetCellStyleDisplay(row, col).Format;
            return v is IFormattable f && format.Length > 0 ? f.ToString(format, CultureInfo.CurrentCulture) : Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        public CellRange GetCellRange(int r1, int c1, int r2, int c2) => new CellRange(this, r1, c1, r2, c2);

        public bool IsCellValid(int row, int col) => row >= 0 && col >= 0 && row < rows.Count && col < cols.Count;

        public void SetCellStyle(int row, int col, CellStyle style)
        {
            Row r = rows[row];
            if (r.cellStyles == null) r.cellStyles = new System.Collections.Generic.Dictionary<Column, CellStyle>();
            r.cellStyles[cols[col]] = style;
            Invalidate(GetCellRange(row, col, row, col));
        }

        /// <summary>The style set on the cell itself, or null.</summary>
        public CellStyle GetCellStyle(int row, int col)
        {
            CellStyle s = null;
            rows[row].cellStyles?.TryGetValue(cols[col], out s);
            return s;
        }

        /// <summary>
        /// The style a cell is drawn with: its own, else its row's, else its column's (scrollable
        /// cells only), else Fixed for header cells and Normal or Alternate (every second row) for the rest.
        /// </summary>
        public CellStyle GetCellStyleDisplay(int row, int col)
        {
            CellStyle s = GetCellStyle(row, col) ?? rows[row].Style;
            if (s != null) return s;
            if (row < rows.Fixed || col < cols.Fixed) return styles.Fixed;
            return cols[col].Style ?? ((row - rows.Fixed) % 2 == 1 ? styles.Alternate : styles.Normal);
        }

        public void SetCellImage(int row, int col, Image image)
        {
            Row r = rows[row];
            if (r.images == null) r.images = new System.Collections.Generic.Dictionary<Column, Image>();
            r.images[cols[col]] = image;
            InvalidateGridCell(row, col);
        }

        public Image GetCellImage(int row, int col)
        {
            Image img = null;
            rows[row].images?.TryGetValue(cols[col], out img);
            return img;
        }

        void InvalidateGridCell(int row, int col)
        {
            if (!dirty && row < RowCount && col < ColumnCount) InvalidateCell(col, row);
        }

        public virtual void Invalidate(CellRange rg)
        {
            for (int r = Math.Max(rg.TopRow, 0); r <= rg.BottomRow && r < rows.Count; r++)
                for (int c = Math.Max(rg.LeftCol, 0); c <= rg.RightCol && c < cols.Count; c++)
                    InvalidateGridCell(r, c);
        }
        #endregion

        #region Selection
        public int Row { get => row; set => SetSelection(value, col, value, col); }
        public int Col { get => col; set => SetSelection(row, value, row, value); }
        public int RowSel { get => rowSel; set => SetSelection(row, col, value, colSel); }
        public CellRange Selection => new CellRange(this, row, col, rowSel, colSel);

        public int MouseRow => mouseRow;
        public int MouseCol => mouseCol;

        /// <summary>Makes (row, col) the current cell and scrolls it into view.</summary>
        public void Select(int row, int col)
        {
            SetSelection(row, col, row, col);
            ShowCell(row, col);
        }

        public void Select(int row, int col, int rowSel, int colSel) => SetSelection(row, col, rowSel, colSel);
        public void Select(CellRange rg) => SetSelection(rg.r1, rg.c1, rg.r2, rg.c2);

        public void ShowCell(int row, int col)
        {
            if (dirty || row < rows.Fixed || row >= RowCount || !base.Rows[row].Visible) return;
            if (row < FirstDisplayedScrollingRowIndex || row >= FirstDisplayedScrollingRowIndex + DisplayedRowCount(false))
                FirstDisplayedScrollingRowIndex = row;
        }

        /// <summary>
        /// In this stub a move of the current cell cannot be vetoed, because no BeforeRowColChange
        /// or BeforeSelChange event is raised. C1FlexGrid raises both, with a Cancel flag, before
        /// the selection moves.
        /// </summary>
        void SetSelection(int r, int c, int rs, int cs)
        {
            if (r == row && c == col && rs == rowSel && cs == colSel) return;
            if (editor != null && !EndEditor(false)) return;
            CellRange old = Selection, nw = new CellRange(this, r, c, rs, cs);
            bool moved = r != row || c != col;
            row = r; col = c; rowSel = rs; colSel = cs;
            ApplyCurrent();
            Invalidate();
            if (moved)
            {
                OnAfterRowColChange(new RangeEventArgs(old, nw));
                OnRowColChange(EventArgs.Empty);
                OnEnterCell(EventArgs.Empty);
            }
            OnSelChange(EventArgs.Empty);
        }

        bool IsHighlighted(int r, int c)
        {
            if (HighLight == HighLightEnum.Never || r < rows.Fixed || c < cols.Fixed) return false;
            if (rows[r].Selected) return true;
            CellRange s = Selection;
            if (row < 0) return false;
            switch (SelectionMode)
            {
                case SelectionModeEnum.Row:
                case SelectionModeEnum.ListBox: return r >= s.TopRow && r <= s.BottomRow;
                case SelectionModeEnum.Cell: return false;
                default: return s.Contains(r, c) && !(r == row && c == col);
            }
        }
        #endregion

        #region Sorting
        /// <summary>Sorts the scrollable rows on a column's values; bound rows keep their DataIndex.</summary>
        public void Sort(SortFlags order, int col)
        {
            var data = rows.items.GetRange(rows.Fixed, rows.Count - rows.Fixed);
            Column key = cols[col];
            var sorted = new System.Collections.Generic.List<RowCol>(System.Linq.Enumerable.OrderBy(data, x => ((Row)x).GetValue(key), System.Collections.Generic.Comparer<object>.Create(Comparer.Default.Compare)));
            if ((order & SortFlags.Descending) != 0) sorted.Reverse();
            rows.items.RemoveRange(rows.Fixed, sorted.Count);
            rows.items.AddRange(sorted);
            rows.Renumber(rows.Fixed);
            SyncGrid();
            sortCol = col; sortOrder = order;
            OnAfterSort(new SortColEventArgs(col));
        }

        int sortCol = -1;
        SortFlags sortOrder;
        #endregion

        #region Editing
        public string ComboList { get => comboList; set => comboList = value ?? ""; }

        /// <summary>The control editing a cell now, or null.</summary>
        public Control Editor => editor;

        public bool StartEditing() => StartEditing(row, col);

        /// <summary>
        /// Raises BeforeEdit; unless cancelled, lays an editor over the cell and raises StartEdit.
        /// The list comes from ComboList, else the cell's style, column or row: "a|b" offers a fixed
        /// list, a leading "|" lets the text be typed too, and "..." shows a cell button instead.
        /// </summary>
        public bool StartEditing(int row, int col)
        {
            if (editor != null && !EndEditor(false)) return false;
            if (!allowEditing || row < rows.Fixed || col < cols.Fixed || row >= rows.Count || col >= cols.Count
                || !rows[row].AllowEditing || !cols[col].AllowEditing) return false;
            if (row != this.row || col != this.col) Select(row, col);
            var e = new RowColEventArgs(row, col);
            OnBeforeEdit(e);
            if (e.Cancel) return false;
            string items = comboList.Length > 0 ? comboList : EditList(row, col);
            Control ed = cols[col].Editor;
            if (ed == null)
            {
                if (items.Length > 0 && items != "...")
                {
                    var cb = new ComboBox { DropDownStyle = items[0] == '|' ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList };
                    foreach (string s in items.Split('|')) if (s.Length > 0) cb.Items.Add(s);
                    cb.DropDownClosed += (s, a) => EndEditor(false);
                    ed = cb;
                }
                else ed = new TextBox();
                ed.KeyDown += EditorKeyDown;
            }
            editor = ed;
            editRow = row; editCol = col;
            ed.Font = GetCellStyleDisplay(row, col).Font;
            if (ed.Parent != this) Controls.Add(ed);
            ed.Text = GetDataDisplay(row, col);
            if (!dirty && row < RowCount && col < ColumnCount) ed.Bounds = GetCellDisplayRectangle(col, row, false);
            ed.Visible = true;
            ed.Leave += EditorLeave;
            ed.Focus();
            (ed as TextBox)?.SelectAll();
            (ed as ComboBox)?.SelectAll();
            OnStartEdit(new RowColEventArgs(row, col));
            return true;
        }

        public void FinishEditing() => EndEditor(false);

        /// <summary>
        /// Ends an edit: unless cancelled, raises ValidateEdit, stores the editor's text (converted
        /// to the cell's DataType) and raises AfterEdit. Returns false while the edit stays open.
        /// </summary>
        bool EndEditor(bool cancel)
        {
            Control ed = editor;
            if (ed == null) return true;
            int r = editRow, c = editCol;
            object value = null;
            if (!cancel)
            {
                var v = new ValidateEditEventArgs(r, c);
                OnValidateEdit(v);
                if (v.Cancel || !TryConvert(ed.Text, GetCellStyleDisplay(r, c).DataType ?? cols[c].DataType, out value)) return false;
            }
            editor = null;
            ed.Leave -= EditorLeave;
            bool refocus = ed.Focused;
            if (ed == cols[c].Editor) ed.Visible = false;
            else { Controls.Remove(ed); ed.Dispose(); }
            if (refocus) Focus();
            if (cancel) return true;
            this[r, c] = value;
            OnAfterEdit(new RowColEventArgs(r, c));
            return true;
        }

        static bool TryConvert(string text, Type type, out object value)
        {
            value = text;
            type = type == null ? null : Nullable.GetUnderlyingType(type) ?? type;
            if (type == null || type == typeof(string) || type == typeof(object)) return true;
            if (text.Length == 0) { value = null; return true; }
            try
            {
                value = type.IsEnum ? Enum.Parse(type, text) : Convert.ChangeType(text, type, CultureInfo.CurrentCulture);
                return true;
            }
            catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException || ex is ArgumentException)
            {
                return false;
            }
        }

        void EditorKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape) EndEditor(true);
            else if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Tab) EndEditor(false);
            else return;
            e.Handled = e.SuppressKeyPress = true;
        }

        void EditorLeave(object sender, EventArgs e) => EndEditor(false);

        /// <summary>The cell's list: its style's, else its column's, else its row's.</summary>
        string EditList(int r, int c)
        {
            string s = GetCellStyleDisplay(r, c).ComboList;
            if (s.Length == 0) s = cols[c].ComboList;
            return s.Length > 0 ? s : rows[r].ComboList;
        }

        bool HasButton(int r, int c) =>
            r >= rows.Fixed && c >= cols.Fixed && (ShowButtons == ShowButtonsEnum.Always || (r == row && c == col)) && EditList(r, c) == "...";
        #endregion

        #region Mouse and keyboard
        protected override void OnMouseMove(MouseEventArgs e)
        {
            DataGridView.HitTestInfo h = base.HitTest(e.X, e.Y);
            mouseRow = h.RowIndex; mouseCol = h.ColumnIndex;
            bool edge = ResizeTarget(e.X, e.Y) >= 0;
            if (resizeCol >= 0) cols[resizeCol].Width = Math.Max(resizeWidth + e.X - resizeX, 2);
            else if (edge != sizingCursor) Cursor = (sizingCursor = edge) ? Cursors.VSplit : Cursors.Default;
            base.OnMouseMove(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            mouseRow = mouseCol = -1;
            base.OnMouseLeave(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            DataGridView.HitTestInfo h = base.HitTest(e.X, e.Y);
            int r = mouseRow = h.RowIndex, c = mouseCol = h.ColumnIndex;
            bool wasCurrent = r == row && c == col;
            int target = e.Button == MouseButtons.Left ? ResizeTarget(e.X, e.Y) : -1;
            base.OnMouseDown(e);
            if (target >= 0)
            {
                var be = new RowColEventArgs(-1, target);
                OnBeforeResizeColumn(be);
                if (!be.Cancel) { resizeCol = target; resizeX = e.X; resizeWidth = cols[target].WidthDisplay; }
                return;
            }
            if (e.Button != MouseButtons.Left || r < 0 || c < 0 || r >= rows.Count || c >= cols.Count) return;
            if (r < rows.Fixed)
            {
                if (AllowSorting != AllowSortingEnum.None && c >= cols.Fixed && r == rows.Fixed - 1)
                    Sort(sortCol == c && sortOrder == SortFlags.Ascending ? SortFlags.Descending : SortFlags.Ascending, c);
                return;
            }
            if (c < cols.Fixed) return;
            Rectangle rc = GetCellDisplayRectangle(c, r, false);
            if (c == tree.Column && rows[r].isNode && e.X >= rc.X + TreeIndent(r, c) - tree.Indent && e.X < rc.X + TreeIndent(r, c))
            {
                Node n = rows[r].Node;
                n.Collapsed = !n.Collapsed;
                OnAfterCollapse(new RowColEventArgs(r, c));
                return;
            }
            // Here a mouse click always selects a single cell whatever SelectionMode is, and
            // neither dragging nor Shift extends the selection. C1FlexGrid extends the selection
            // with the mouse in its range and row selection modes.
            SetSelection(r, c, r, c);
            if (HasButton(r, c) && e.X >= rc.Right - rc.Height)
            {
                var be = new RowColEventArgs(r, c);
                OnBeforeEdit(be);
                if (!be.Cancel) OnCellButtonClick(new RowColEventArgs(r, c));
            }
            else if (wasCurrent && e.Clicks == 1) StartEditing();
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (resizeCol < 0) return;
            int c = resizeCol;
            resizeCol = -1;
            OnAfterResizeColumn(new RowColEventArgs(-1, c));
        }

        /// <summary>The column whose right edge in a fixed row is under (x, y), or -1.</summary>
        int ResizeTarget(int x, int y)
        {
            if (dirty) return -1;
            DataGridView.HitTestInfo h = base.HitTest(x, y);
            if (h.RowIndex < 0 || h.RowIndex >= rows.Fixed || h.ColumnIndex < 0) return -1;
            Rectangle rc = GetCellDisplayRectangle(h.ColumnIndex, h.RowIndex, false);
            int target = -1;
            if (x >= rc.Right - 3) target = h.ColumnIndex;
            else if (x <= rc.Left + 3) for (int c = h.ColumnIndex - 1; c >= 0 && target < 0; c--) if (cols[c].visible) target = c;
            return target >= 0 && cols[target].AllowResizing ? target : -1;
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            if (mouseRow == row && mouseCol == col && editor == null) StartEditing();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (!e.Handled && e.KeyCode == Keys.F2 && editor == null) e.Handled = StartEditing();
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || editor != null || char.IsControl(e.KeyChar) || !StartEditing()) return;
            if (editor is TextBox || (editor is ComboBox cb && cb.DropDownStyle == ComboBoxStyle.DropDown))
            {
                editor.Text = e.KeyChar.ToString();
                (editor as TextBox)?.Select(1, 0);
                (editor as ComboBox)?.Select(1, 0);
            }
            e.Handled = true;
        }
        #endregion

        #region Painting
        protected override void OnPaint(PaintEventArgs e)
        {
            if (redraw && !dirty) base.OnPaint(e);
        }

        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0 || e.RowIndex >= rows.Count || e.ColumnIndex >= cols.Count) { base.OnCellPainting(e); return; }
            DrawCell(new PaintEventArgs(e.Graphics, e.CellBounds), e.RowIndex, e.ColumnIndex);
            e.Handled = true;
        }

        int TreeIndent(int r, int c)
        {
            if (c != tree.Column || r < rows.Fixed) return 0;
            int lv = 0;
            for (int i = r; i >= rows.Fixed; i--)
                if (rows[i].isNode) { lv = rows[i].level + (i == r ? 0 : 1); break; }
            return (lv + 1) * tree.Indent;
        }

        /// <summary>Paints one cell into e.ClipRectangle and returns the width painted.</summary>
        protected virtual int DrawCell(PaintEventArgs e, int row, int col)
        {
            Graphics g = e.Graphics;
            Rectangle rc = e.ClipRectangle;
            CellStyle s = GetCellStyleDisplay(row, col);
            bool hl = IsHighlighted(row, col);
            using (var b = new SolidBrush(hl ? styles.Highlight.BackColor : s.BackColor)) g.FillRectangle(b, rc);
            Rectangle text = Rectangle.FromLTRB(rc.Left + 2, rc.Top, rc.Right - 2, rc.Bottom);
            int indent = TreeIndent(row, col);
            if (indent > 0)
            {
                text.X = rc.X + indent;
                text.Width = Math.Max(rc.Right - text.X, 0);
                Row r = rows[row];
                if (r.isNode && r.Node.HasChildren)
                {
                    var box = new Rectangle(text.X - tree.Indent, rc.Y, tree.Indent, rc.Height);
                    Image glyph = r.collapsed ? tree.NodeImageCollapsed : tree.NodeImageExpanded;
                    if (glyph != null) g.DrawImage(glyph, Place(glyph.Size, box, ImageAlignEnum.CenterCenter));
                    else
                    {
                        var sq = new Rectangle(box.X + box.Width / 2 - 4, box.Y + box.Height / 2 - 4, 8, 8);
                        g.DrawRectangle(SystemPens.ControlDark, sq);
                        g.DrawLine(SystemPens.ControlText, sq.Left + 2, sq.Top + 4, sq.Right - 2, sq.Top + 4);
                        if (r.collapsed) g.DrawLine(SystemPens.ControlText, sq.Left + 4, sq.Top + 2, sq.Left + 4, sq.Bottom - 2);
                    }
                }
            }
            if (HasButton(row, col))
            {
                var btn = new Rectangle(rc.Right - rc.Height, rc.Y, rc.Height, rc.Height);
                ButtonRenderer.DrawButton(g, btn, System.Windows.Forms.VisualStyles.PushButtonState.Normal);
                if (CellButtonImage != null) g.DrawImage(CellButtonImage, Place(CellButtonImage.Size, btn, ImageAlignEnum.CenterCenter));
                else TextRenderer.DrawText(g, "...", Font, btn, SystemColors.ControlText);
                text.Width = Math.Max(text.Width - rc.Height, 0);
            }
            Image img = GetCellImage(row, col);
            if (img != null) g.DrawImage(img, Place(img.Size, text, cols[col].imageAlign ?? s.ImageAlign));
            object value = this[row, col];
            TextRenderer.DrawText(g, GetDataDisplay(row, col), s.Font, text, hl ? styles.Highlight.ForeColor : s.ForeColor, Flags(s.TextAlign, value));
            if (s.Border.Style != BorderStyleEnum.None)
                using (var pen = new Pen(s.Border.Color, s.Border.Width))
                {
                    if (s.Border.Direction != BorderDirEnum.Vertical) g.DrawLine(pen, rc.Left, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1);
                    if (s.Border.Direction != BorderDirEnum.Horizontal) g.DrawLine(pen, rc.Right - 1, rc.Top, rc.Right - 1, rc.Bottom - 1);
                }
            if (row == this.row && col == this.col && FocusRect != FocusRectEnum.None && Focused && editor == null)
                ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(rc, -1, -1));
            return rc.Width;
        }

        static Rectangle Place(Size size, Rectangle box, ImageAlignEnum align)
        {
            int h = (int)align / 3, v = (int)align % 3;
            int x = h == 0 ? box.X : h == 1 ? box.X + (box.Width - size.Width) / 2 : box.Right - size.Width;
            int y = v == 0 ? box.Y : v == 1 ? box.Y + (box.Height - size.Height) / 2 : box.Bottom - size.Height;
            return new Rectangle(new Point(x, y), size);
        }

        static TextFormatFlags Flags(TextAlignEnum align, object value)
        {
            int h = (int)align / 3, v = (int)align % 3;
            if (h == 3) h = value is string || value == null || value is DBNull ? 0 : 2;
            TextFormatFlags f = TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix;
            f |= h == 0 ? TextFormatFlags.Left : h == 1 ? TextFormatFlags.HorizontalCenter : TextFormatFlags.Right;
            f |= v == 0 ? TextFormatFlags.Top : v == 1 ? TextFormatFlags.VerticalCenter : TextFormatFlags.Bottom;
            return f;
        }
        #endregion

        #region Events
        public event RowColEventHandler BeforeEdit;
        public event RowColEventHandler AfterEdit;
        public event RangeEventHandler AfterRowColChange;
        public event EventHandler RowColChange;
        public event EventHandler EnterCell;
        public event EventHandler SelChange;
        public event SortColEventHandler AfterSort;

        protected virtual void OnBeforeEdit(RowColEventArgs e) => BeforeEdit?.Invoke(this, e);
        /// <summary>
        /// OnStartEdit, OnValidateEdit, OnCellButtonClick, OnAfterCollapse, OnBeforeResizeColumn
        /// and OnAfterResizeColumn have empty bodies in this stub, and it declares no matching
        /// events. Handlers outside a subclass therefore cannot see an edit start, reject an edited
        /// value, react to the cell button, or learn of a collapse or a column resize. C1FlexGrid
        /// raises StartEdit, ValidateEdit, CellButtonClick, AfterCollapse, BeforeResizeColumn and
        /// AfterResizeColumn for these.
        /// </summary>
        protected virtual void OnStartEdit(RowColEventArgs e) { }
        protected virtual void OnValidateEdit(ValidateEditEventArgs e) { }
        protected virtual void OnAfterEdit(RowColEventArgs e) => AfterEdit?.Invoke(this, e);
        protected virtual void OnCellButtonClick(RowColEventArgs e) { }
        protected virtual void OnAfterRowColChange(RangeEventArgs e) => AfterRowColChange?.Invoke(this, e);
        protected virtual void OnRowColChange(EventArgs e) => RowColChange?.Invoke(this, e);
        protected virtual void OnEnterCell(EventArgs e) => EnterCell?.Invoke(this, e);
        protected virtual void OnSelChange(EventArgs e) => SelChange?.Invoke(this, e);
        protected virtual void OnAfterCollapse(RowColEventArgs e) { }
        protected virtual void OnBeforeResizeColumn(RowColEventArgs e) { }
        protected virtual void OnAfterResizeColumn(RowColEventArgs e) { }
        protected virtual void OnAfterSort(SortColEventArgs e) => AfterSort?.Invoke(this, e);
        #endregion
    }
}
