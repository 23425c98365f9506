// Stand-in for DotNetBar (DevComponents.DotNetBar.SuperGrid): the SuperGrid, built on DataGridView. The grid's
// PrimaryGrid holds the columns, rows and cell values; the DataGridView shows them (virtual mode) and raises the
// row and cell events. Only what the project calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using DevComponents.DotNetBar.SuperGrid.Style;

namespace DevComponents.DotNetBar.SuperGrid
{
    public enum ColumnAutoSizeMode { None, AllCells, Fill }
    public enum RowWhitespaceClickBehavior { ClearSelection, SingleSelect }
    public enum SelectionGranularity { Row }
    public enum RelativeSelection { Next }
    public enum GridLines { None }
    public enum TabSelection { Control }
    public enum HeaderArea { InContent }

    /// <summary>A part of the grid: a panel, a row or a column.</summary>
    public abstract class GridElement
    {
        public GridPanel GridPanel { get; internal set; }
        public SuperGridControl SuperGrid { get { return GridPanel?.Grid; } }
    }

    /// <summary>One column: its name, the data field it shows, its width and styles.</summary>
    public class GridColumn : GridElement
    {
        private string _name, _header;
        private int _width = 100;
        private bool _visible = true;

        public GridColumn() { }
        public GridColumn(string name) { _name = name; }

        public string Name { get { return _name; } set { _name = value; SuperGrid?.RefreshView(); } }
        public string HeaderText { get { return _header ?? _name; } set { _header = value; SuperGrid?.RefreshView(); } }
        public string DataPropertyName { get; set; }
        public bool Visible { get { return _visible; } set { _visible = value; SuperGrid?.RefreshView(); } }
        public int Width { get { return _width; } set { _width = value; SuperGrid?.RefreshView(); } }
        public int FillWeight { get; set; } = 100;
        public ColumnAutoSizeMode AutoSizeMode { get; set; }
        public bool AllowEdit { get; set; } = true;
        public bool ReadOnly { get; set; }
        public string ToolTip { get; set; }
        public string FilterExpr { get; set; }
        public object FilterDisplayValue { get; set; }
        public object FilterValue { get; set; }
        public CellVisualStyles CellStyles { get; } = new CellVisualStyles();
        public int ColumnIndex { get { return GridPanel == null ? -1 : GridPanel.Columns.IndexOf(this); } }
    }

    /// <summary>One value of a row.</summary>
    public class GridCell
    {
        private object _value;

        public GridCell() { }
        public GridCell(object value) { _value = value; }

        public GridRow GridRow { get; internal set; }
        public GridColumn GridColumn { get { return GridRow?.GridPanel?.Columns.ElementAtOrDefault(GridRow.Cells.IndexOf(this)); } }

        /// <summary>The value; on a bound row it is read from and written to the row's data item.</summary>
        public object Value
        {
            get
            {
                GridColumn c = GridColumn;
                return GridRow?.DataItem != null && c != null ? GridPanel.ReadField(GridRow.DataItem, c) : _value;
            }
            set
            {
                GridColumn c = GridColumn;
                if (GridRow?.DataItem != null && c != null) GridPanel.WriteField(GridRow.DataItem, c, value); else _value = value;
                GridRow?.SuperGrid?.OnCellValueChanged(this);
            }
        }
    }

    /// <summary>One row: its cells, its data item when bound, its selection and state.</summary>
    public class GridRow : GridElement
    {
        public GridRow(params object[] values)
        {
            foreach (object v in values ?? new object[0]) Cells.Add(new GridCell(v));
        }

        public GridCellCollection Cells { get; private set; } = new GridCellCollection();
        public GridItemsCollection Rows { get; } = new GridItemsCollection(null);
        public CellVisualStyles CellStyles { get; } = new CellVisualStyles();
        public object DataItem { get; internal set; }
        public bool IsDeleted { get; internal set; }
        public bool IsInsertRow { get; internal set; }
        public bool IsSelected
        {
            get { return GridPanel != null && GridPanel.SelectedRowSet.Contains(this); }
            set { if (GridPanel == null) return; if (value) GridPanel.SelectedRowSet.Add(this); else GridPanel.SelectedRowSet.Remove(this); SuperGrid?.ShowSelection(); }
        }
        public int Index { get { return GridPanel == null ? -1 : GridPanel.Rows.IndexOf(this); } }

        public GridCell this[int index] { get { EnsureCells(index + 1); return Cells[index]; } }
        public GridCell this[GridColumn column] { get { return this[column.ColumnIndex]; } }
        public GridCell this[string columnName] { get { return this[GridPanel.Columns[columnName]]; } }

        /// <summary>Makes this the grid's current row.</summary>
        public bool SetActive() { return SetActive(false); }
        public bool SetActive(bool select)
        {
            if (GridPanel == null) return false;
            GridPanel.ActiveRow = this;
            if (select) IsSelected = true;
            SuperGrid?.ShowActiveRow();
            return true;
        }

        internal void EnsureCells(int count)
        {
            while (Cells.Count < count) Cells.Add(new GridCell());
            foreach (GridCell c in Cells) c.GridRow = this;
        }
    }

    public class GridCellCollection : List<GridCell> { }

    /// <summary>The rows of a panel; removing a row marks it deleted until PurgeDeletedRows.</summary>
    public class GridItemsCollection : Collection<GridElement>
    {
        private readonly GridPanel _panel;

        public GridItemsCollection(GridPanel panel) { _panel = panel; }

        protected override void InsertItem(int index, GridElement item)
        {
            base.InsertItem(index, item);
            if (_panel == null) return;
            item.GridPanel = _panel;
            (item as GridRow)?.EnsureCells(_panel.Columns.Count);
            _panel.Grid?.RefreshView();
        }

        public new bool Remove(GridElement item)
        {
            var row = item as GridRow;
            if (_panel == null || row == null || !Contains(row)) return base.Remove(item);
            row.IsDeleted = true;
            _panel.SelectedRowSet.Remove(row);
            _panel.Grid?.OnRowDeleted(row);
            _panel.Grid?.RefreshView();
            return true;
        }

        internal void RemoveNow(GridElement item) { base.Remove(item); }

        protected override void ClearItems()
        {
            base.ClearItems();
            if (_panel == null) return;
            _panel.SelectedRowSet.Clear();
            _panel.Grid?.RefreshView();
        }
    }

    /// <summary>The columns of a panel.</summary>
    public class GridColumnCollection : Collection<GridColumn>
    {
        private readonly GridPanel _panel;

        public GridColumnCollection(GridPanel panel) { _panel = panel; }

        public GridColumn this[string name]
        {
            get
            {
                GridColumn c = this.FirstOrDefault(x => x.Name == name);
                if (c == null) throw new KeyNotFoundException(name);
                return c;
            }
        }

        protected override void InsertItem(int index, GridColumn item)
        {
            base.InsertItem(index, item);
            item.GridPanel = _panel;
            foreach (GridRow r in _panel.Rows.OfType<GridRow>()) r.Cells.Insert(index, new GridCell { GridRow = r });
            _panel.Grid?.RefreshView();
        }
        protected override void RemoveItem(int index)
        {
            base.RemoveItem(index);
            foreach (GridRow r in _panel.Rows.OfType<GridRow>()) if (r.Cells.Count > index) r.Cells.RemoveAt(index);
            _panel.Grid?.RefreshView();
        }
    }

    public class SelectedElementCollection : List<GridElement>
    {
        public SelectedElementCollection(IEnumerable<GridElement> items) : base(items) { }
    }

    /// <summary>The column header band.</summary>
    public class GridColumnHeader
    {
        private readonly GridPanel _panel;
        private bool _visible = true;

        internal GridColumnHeader(GridPanel panel) { _panel = panel; }

        public bool Visible { get { return _visible; } set { _visible = value; _panel.Grid?.RefreshView(); } }
        public Image FilterImage { get; set; }
        public Rectangle Bounds
        {
            get
            {
                SuperGridControl g = _panel.Grid;
                return g == null || !g.ColumnHeadersVisible ? Rectangle.Empty : new Rectangle(0, 0, g.Width, g.ColumnHeadersHeight);
            }
        }
    }

    public class GridFilter
    {
        public bool Visible { get; set; }
    }

    /// <summary>The grid's rows and columns, its data source and selection.</summary>
    public class GridPanel : GridElement
    {
        private object _dataSource;
        internal readonly HashSet<GridRow> SelectedRowSet = new HashSet<GridRow>();

        public GridPanel()
        {
            GridPanel = this;
            Columns = new GridColumnCollection(this);
            Rows = new GridItemsCollection(this);
            ColumnHeader = new GridColumnHeader(this);
        }

        internal SuperGridControl Grid { get; set; }
        internal GridRow ActiveRow { get; set; }

        public GridColumnCollection Columns { get; }
        public GridItemsCollection Rows { get; }
        public GridColumnHeader ColumnHeader { get; }
        public GridFilter Filter { get; } = new GridFilter();
        public bool EnableFiltering { get; set; }
        public bool AutoGenerateColumns { get; set; } = true;
        public ColumnAutoSizeMode ColumnAutoSizeMode { get; set; }
        public RowWhitespaceClickBehavior RowWhitespaceClickBehavior { get; set; }
        public SelectionGranularity SelectionGranularity { get; set; }
        public RelativeSelection InitialSelection { get; set; }
        public GridLines GridLines { get; set; }
        public bool EnterKeySelectsNextRow { get; set; }
        public bool MultiSelect { get { return Grid?.MultiSelect ?? true; } set { if (Grid != null) Grid.MultiSelect = value; } }
        public bool ShowColumnHeader { get { return ColumnHeader.Visible; } set { ColumnHeader.Visible = value; } }
        public bool ShowRowHeaders { get { return Grid?.RowHeadersVisible ?? false; } set { if (Grid != null) Grid.RowHeadersVisible = value; } }
        public bool UseAlternateRowStyle { get; set; }

        public IEnumerable<GridElement> SelectedRows { get { return Rows.OfType<GridRow>().Where(r => SelectedRowSet.Contains(r)).Cast<GridElement>(); } }
        public SelectedElementCollection GetSelectedRows() { return new SelectedElementCollection(SelectedRows); }

        /// <summary>Binds the panel: one row per item of a DataTable, DataView or list; columns are made for its fields when asked.</summary>
        public object DataSource
        {
            get { return _dataSource; }
            set
            {
                _dataSource = value;
                Rows.Clear();
                IList items = (value as IListSource)?.GetList() ?? value as IList;
                if (items != null)
                {
                    if (AutoGenerateColumns && Columns.Count == 0)
                        foreach (PropertyDescriptor p in ListBindingHelper.GetListItemProperties(items))
                            Columns.Add(new GridColumn(p.Name) { DataPropertyName = p.Name });
                    foreach (object item in items) Rows.Add(new GridRow { DataItem = item });
                }
                Grid?.OnDataBindingComplete();
            }
        }

        public void Select(GridElement item) { if (item is GridRow r) r.IsSelected = true; }
        public void ClearAll() { SelectedRowSet.Clear(); Grid?.ShowSelection(); }

        /// <summary>Drops the rows marked deleted.</summary>
        public void PurgeDeletedRows()
        {
            foreach (GridRow r in Rows.OfType<GridRow>().Where(r => r.IsDeleted).ToList()) Rows.RemoveNow(r);
            Grid?.RefreshView();
        }

        /// <summary>Copies the selected rows' visible values, tab separated, to the clipboard.</summary>
        public void CopySelectedCellsToClipboard(bool includeColumnHeaders, bool includeRowHeaders)
        {
            var visible = Columns.Where(c => c.Visible).ToList();
            var sb = new StringBuilder();
            if (includeColumnHeaders) sb.AppendLine(string.Join("\t", visible.Select(c => c.HeaderText)));
            foreach (GridRow r in SelectedRows.Cast<GridRow>())
                sb.AppendLine(string.Join("\t", visible.Select(c => Convert.ToString(r[c].Value))));
            if (sb.Length > 0) Clipboard.SetText(sb.ToString());
        }

        internal static object ReadField(object item, GridColumn c)
        {
            PropertyDescriptor p = TypeDescriptor.GetProperties(item).Find(c.DataPropertyName ?? c.Name, true);
            object v = p?.GetValue(item);
            return v == DBNull.Value ? null : v;
        }

        internal static void WriteField(object item, GridColumn c, object value)
        {
            PropertyDescriptor p = TypeDescriptor.GetProperties(item).Find(c.DataPropertyName ?? c.Name, true);
            p?.SetValue(item, value ?? (item is System.Data.DataRowView ? DBNull.Value : null));
        }
    }

    public class GridEventArgs : EventArgs
    {
        public GridEventArgs(GridPanel gridPanel) { GridPanel = gridPanel; }
        public GridPanel GridPanel { get; }
    }

    public class GridRowDeletedEventArgs : GridEventArgs
    {
        public GridRowDeletedEventArgs(GridRow row) : base(row.GridPanel) { GridRow = row; }
        public GridRow GridRow { get; }
    }

    public class GridCellEventArgs : GridEventArgs
    {
        public GridCellEventArgs(GridCell cell) : base(cell?.GridRow?.GridPanel) { GridCell = cell; }
        public GridCell GridCell { get; }
    }

    public class GridCellValueChangedEventArgs : GridCellEventArgs
    {
        public GridCellValueChangedEventArgs(GridCell cell) : base(cell) { }
    }

    public class GridCellClickEventArgs : GridCellEventArgs
    {
        public GridCellClickEventArgs(GridCell cell, MouseEventArgs e) : base(cell) { MouseEventArgs = e; }
        public MouseEventArgs MouseEventArgs { get; }
    }

    public class GridCellMouseEventArgs : GridCellEventArgs
    {
        public GridCellMouseEventArgs(GridCell cell, MouseEventArgs e) : base(cell) { MouseEventArgs = e; }
        public MouseEventArgs MouseEventArgs { get; }
    }

    public class GridDataBindingCompleteEventArgs : GridEventArgs
    {
        public GridDataBindingCompleteEventArgs(GridPanel panel) : base(panel) { }
    }

    public class GridGetColumnHeaderToolTipEventArgs : GridEventArgs
    {
        public GridGetColumnHeaderToolTipEventArgs(GridColumn column, HeaderArea area, string toolTip) : base(column?.GridPanel) { GridColumn = column; HitArea = area; ToolTip = toolTip; }
        public GridColumn GridColumn { get; }
        public HeaderArea HitArea { get; }
        public string ToolTip { get; set; }
        public bool Cancel { get; set; }
    }

    public class GridFilterPopupOpeningEventArgs : GridEventArgs
    {
        public GridFilterPopupOpeningEventArgs(GridColumn column) : base(column?.GridPanel) { GridColumn = column; }
        public GridColumn GridColumn { get; }
        public bool Cancel { get; set; }
    }

    public class FilterExprColors
    {
        public Color SysFunction { get; set; }
    }

    /// <summary>The grid control: shows its PrimaryGrid and raises the row and cell events.</summary>
    public class SuperGridControl : DataGridView
    {
        private bool _syncing;

        public SuperGridControl()
        {
            PrimaryGrid = new GridPanel { Grid = this };
            VirtualMode = true;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            RowHeadersVisible = false;
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            base.CellValueNeeded += (s, e) => { GridRow r = ViewRow(e.RowIndex); GridColumn c = ViewColumn(e.ColumnIndex); if (r != null && c != null) e.Value = r[c].Value; };
            base.CellValuePushed += (s, e) => { GridRow r = ViewRow(e.RowIndex); GridColumn c = ViewColumn(e.ColumnIndex); if (r != null && c != null) r[c].Value = e.Value; };
            base.SelectionChanged += (s, e) =>
            {
                if (_syncing) return;
                PrimaryGrid.SelectedRowSet.Clear();
                foreach (DataGridViewRow vr in base.SelectedRows) { GridRow r = ViewRow(vr.Index); if (r != null) PrimaryGrid.SelectedRowSet.Add(r); }
            };
            base.CellClick += (s, e) => { GridRow r = ViewRow(e.RowIndex); GridColumn c = ViewColumn(e.ColumnIndex); if (r != null && c != null) CellClick?.Invoke(this, new GridCellClickEventArgs(r[c], null)); };
            base.CellMouseMove += (s, e) => { GridRow r = ViewRow(e.RowIndex); GridColumn c = ViewColumn(e.ColumnIndex); if (r != null && c != null) CellMouseMove?.Invoke(this, new GridCellMouseEventArgs(r[c], e)); };
            base.CellToolTipTextNeeded += (s, e) =>
            {
                GridColumn c = ViewColumn(e.ColumnIndex);
                if (e.RowIndex != -1 || c == null) return;
                var args = new GridGetColumnHeaderToolTipEventArgs(c, HeaderArea.InContent, c.ToolTip);
                GetColumnHeaderToolTip?.Invoke(this, args);
                e.ToolTipText = args.Cancel ? "" : args.ToolTip;
            };
            base.CellFormatting += (s, e) =>
            {
                GridRow r = ViewRow(e.RowIndex); GridColumn c = ViewColumn(e.ColumnIndex);
                if (r == null || c == null) return;
                ApplyStyle(e.CellStyle, DefaultVisualStyles.CellStyles, c.ReadOnly || !c.AllowEdit);
                ApplyStyle(e.CellStyle, c.CellStyles, c.ReadOnly || !c.AllowEdit);
                ApplyStyle(e.CellStyle, r.CellStyles, c.ReadOnly || !c.AllowEdit);
            };
        }

        public new event EventHandler<GridCellValueChangedEventArgs> CellValueChanged;
        public new event EventHandler<GridCellClickEventArgs> CellClick;
        public new event EventHandler<GridCellMouseEventArgs> CellMouseMove;
        public new event EventHandler<GridDataBindingCompleteEventArgs> DataBindingComplete;
        public event EventHandler<GridRowDeletedEventArgs> RowDeleted;
        public event EventHandler<GridGetColumnHeaderToolTipEventArgs> GetColumnHeaderToolTip;
        public event EventHandler<GridFilterPopupOpeningEventArgs> FilterPopupOpening;

        public GridPanel PrimaryGrid { get; }
        public DefaultVisualStyles DefaultVisualStyles { get; } = new DefaultVisualStyles();
        public FilterExprColors FilterExprColors { get; } = new FilterExprColors();
        public string LicenseKey { get; set; }
        public TabSelection TabSelection { get; set; }
        public bool EditorActive { get { return IsCurrentCellInEditMode; } }

        internal void OnCellValueChanged(GridCell cell) { CellValueChanged?.Invoke(this, new GridCellValueChangedEventArgs(cell)); Invalidate(); }
        internal void OnRowDeleted(GridRow row) { RowDeleted?.Invoke(this, new GridRowDeletedEventArgs(row)); }
        internal void OnDataBindingComplete() { DataBindingComplete?.Invoke(this, new GridDataBindingCompleteEventArgs(PrimaryGrid)); }

        private List<GridColumn> VisibleColumns { get { return PrimaryGrid.Columns.Where(c => c.Visible).ToList(); } }
        private List<GridRow> VisibleRows { get { return PrimaryGrid.Rows.OfType<GridRow>().Where(r => !r.IsDeleted).ToList(); } }
        private GridRow ViewRow(int i) { var rows = VisibleRows; return i >= 0 && i < rows.Count ? rows[i] : null; }
        private GridColumn ViewColumn(int i) { var cols = VisibleColumns; return i >= 0 && i < cols.Count ? cols[i] : null; }

        /// <summary>Shows the panel's current columns and rows.</summary>
        internal void RefreshView()
        {
            _syncing = true;
            try
            {
                var cols = VisibleColumns;
                ColumnHeadersVisible = PrimaryGrid.ColumnHeader.Visible;
                if (Columns.Count != cols.Count || cols.Where((c, i) => Columns[i].Name != (c.Name ?? "")).Any())
                {
                    RowCount = 0;
                    Columns.Clear();
                    foreach (GridColumn c in cols) Columns.Add(new DataGridViewTextBoxColumn { Name = c.Name ?? "" });
                }
                for (int i = 0; i < cols.Count; i++)
                {
                    Columns[i].HeaderText = cols[i].HeaderText;
                    Columns[i].Width = cols[i].Width;
                    Columns[i].ReadOnly = cols[i].ReadOnly || !cols[i].AllowEdit;
                    Columns[i].AutoSizeMode = cols[i].AutoSizeMode == ColumnAutoSizeMode.Fill ? DataGridViewAutoSizeColumnMode.Fill : DataGridViewAutoSizeColumnMode.NotSet;
                }
                if (Columns.Count > 0) RowCount = VisibleRows.Count;
                Invalidate();
            }
            finally { _syncing = false; }
            ShowSelection();
        }

        internal void ShowSelection()
        {
            _syncing = true;
            try
            {
                var rows = VisibleRows;
                for (int i = 0; i < Rows.Count && i < rows.Count; i++) Rows[i].Selected = PrimaryGrid.SelectedRowSet.Contains(rows[i]);
            }
            finally { _syncing = false; }
        }

        internal void ShowActiveRow()
        {
            int i = VisibleRows.IndexOf(PrimaryGrid.ActiveRow);
            if (i >= 0 && i < Rows.Count && Columns.Count > 0 && Columns[0].Visible) CurrentCell = Rows[i].Cells[0];
        }

        private static void ApplyStyle(DataGridViewCellStyle s, CellVisualStyles styles, bool readOnly)
        {
            CellVisualStyle normal = readOnly ? styles.ReadOnly : styles.Default;
            CellVisualStyle selected = readOnly ? styles.ReadOnlySelected : styles.Selected;
            if (!normal.Background.Color1.IsEmpty) s.BackColor = normal.Background.Color1;
            if (!normal.TextColor.IsEmpty) s.ForeColor = normal.TextColor;
            if (!selected.Background.Color1.IsEmpty) s.SelectionBackColor = selected.Background.Color1;
            if (!selected.TextColor.IsEmpty) s.SelectionForeColor = selected.TextColor;
        }
    }
}
