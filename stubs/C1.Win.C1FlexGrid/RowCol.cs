// Stand-in for the ComponentOne C1FlexGrid library (C1.Win.C1FlexGrid): rows, columns, their
// collections and the outline nodes. Cell values live in the rows (or, for a bound row, in the
// data item behind it), keyed by column object, so moving or inserting columns keeps them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    /// <summary>What rows and columns have in common.</summary>
    public abstract class RowCol
    {
        internal C1FlexGrid grid;
        internal int index;
        internal bool visible = true;
        CellStyle style;
        bool allowEditing = true;

        public int Index => index;
        public object UserData { get; set; }

        /// <summary>The list the cells are edited with ("a|b", "|a|b" for free text too, "..." for a cell button).</summary>
        public string ComboList { get; set; } = "";

        public bool Visible
        {
            get => visible;
            set { if (visible == value) return; visible = value; grid?.SyncGrid(); }
        }

        public bool AllowEditing { get => allowEditing; set => allowEditing = value; }

        /// <summary>A control that edits these cells in place of the grid's own editor.</summary>
        public Control Editor { get; set; }

        public CellStyle Style { get => style; set { style = value; grid?.Invalidate(); } }

        /// <summary>The own style, created (based on Normal) when there is none yet.</summary>
        public CellStyle StyleNew => style ?? (Style = grid.Styles.Add(GetType().Name + grid.Styles.Count));
    }

    public class Row : RowCol
    {
        internal readonly Dictionary<Column, object> data = new Dictionary<Column, object>();
        internal Dictionary<Column, CellStyle> cellStyles;
        internal Dictionary<Column, Image> images;
        internal bool bound, isNode, collapsed;
        internal int level, dataIndex = -1;
        bool selected;

        /// <summary>Marks the row as selected (shown highlighted), as in ListBox selection.</summary>
        public bool Selected { get => selected; set { selected = value; grid?.Invalidate(); } }

        public object this[int col] { get => grid[index, col]; set => grid[index, col] = value; }
        public object this[string colName] { get => grid[index, colName]; set => grid[index, colName] = value; }

        /// <summary>The index of the row's item in the bound list (kept when the grid sorts), or -1.</summary>
        public int DataIndex => bound ? dataIndex : -1;

        public int HeightDisplay => grid.Rows.DefaultSize;

        /// <summary>The style the row's cells are drawn with when they have no style of their own.</summary>
        public CellStyle StyleDisplay => grid.GetCellStyleDisplay(index, grid.Cols.Fixed < grid.Cols.Count ? grid.Cols.Fixed : 0);

        public bool IsNode
        {
            get => isNode;
            set { isNode = value; grid?.Invalidate(); }
        }

        Node node;
        public Node Node => isNode ? node ?? (node = new Node(this)) : null;

        internal object GetValue(Column c)
        {
            if (bound && c.pd != null) return c.pd.GetValue(grid.ItemOf(this));
            data.TryGetValue(c, out var v);
            return v;
        }

        internal void SetValue(Column c, object value)
        {
            if (bound && c.pd != null)
            {
                object item = grid.ItemOf(this);
                c.pd.SetValue(item, value ?? DBNull.Value);
                (item as IEditableObject)?.EndEdit();
            }
            else data[c] = value;
        }
    }

    public class Column : RowCol
    {
        internal PropertyDescriptor pd;
        internal int width = -1;
        string name = "", caption = "";

        public string Name { get => name; set => name = value ?? ""; }

        /// <summary>The text of the column's cell in the first fixed row.</summary>
        public string Caption
        {
            get => grid != null && grid.Rows.Fixed > 0 ? Convert.ToString(grid[0, index]) : caption;
            set { if (grid != null && grid.Rows.Fixed > 0) grid[0, index] = value; else caption = value; }
        }

        public int Width { get => width; set { width = value; grid?.SyncGrid(); } }
        public int WidthDisplay { get => width >= 0 ? width : grid.Cols.DefaultSize; set => Width = value; }
        public bool AllowResizing { get; set; } = true;
        public bool AllowDragging { get; set; } = true;
        public Type DataType { get; set; }

        internal ImageAlignEnum? imageAlign;
        /// <summary>Where images sit in this column's cells; unless set, their style decides.</summary>
        public ImageAlignEnum ImageAlign { get => imageAlign ?? (Style ?? grid.Styles.Normal).ImageAlign; set { imageAlign = value; grid?.Invalidate(); } }
    }

    /// <summary>What the row and column collections have in common.</summary>
    public abstract class RowColCollection : IEnumerable
    {
        internal readonly C1FlexGrid grid;
        internal readonly List<RowCol> items = new List<RowCol>();
        int fixedCount;
        internal int defaultSize = -1;
        int minSize;

        internal RowColCollection(C1FlexGrid grid, int fixedCount) { this.grid = grid; this.fixedCount = fixedCount; }

        internal abstract RowCol Create();

        public int Count
        {
            get => items.Count;
            set
            {
                if (value < 0) throw new ArgumentOutOfRangeException(nameof(value));
                while (items.Count > value) RemoveItem(items.Count - 1);
                while (items.Count < value) InsertItem(items.Count, Create());
                grid.SyncGrid();
            }
        }

        /// <summary>The number of header rows or columns at the start, which never scroll.</summary>
        public int Fixed
        {
            get => fixedCount;
            set { fixedCount = value; if (Count < value) Count = value; grid.SyncGrid(); }
        }

        public int MinSize { get => minSize; set { minSize = value; grid.SyncGrid(); } }

        public virtual int DefaultSize { get => defaultSize; set { defaultSize = value; grid.SyncGrid(); } }

        internal void InsertItem(int index, RowCol item)
        {
            item.grid = grid;
            items.Insert(index, item);
            Renumber(index);
        }

        internal void RemoveItem(int index)
        {
            RowCol item = items[index];
            items.RemoveAt(index);
            item.grid = null;
            Renumber(index);
            grid.ItemRemoved(this, item, index);
        }

        internal void Renumber(int from) { for (int i = from; i < items.Count; i++) items[i].index = i; }

        internal void Move(int oldIndex, int newIndex)
        {
            RowCol item = items[oldIndex];
            items.RemoveAt(oldIndex);
            items.Insert(newIndex, item);
            Renumber(Math.Min(oldIndex, newIndex));
            grid.SyncGrid();
        }

        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public class RowCollection : RowColCollection
    {
        internal RowCollection(C1FlexGrid grid) : base(grid, 1) { }
        internal override RowCol Create() => new Row();

        public Row this[int index] => (Row)items[index];

        public override int DefaultSize
        {
            get => defaultSize > 0 ? defaultSize : grid.Font.Height + 4;
            set => base.DefaultSize = value;
        }

        public Row Add() => Insert(Count);

        public Row Insert(int index)
        {
            var row = new Row();
            InsertItem(index, row);
            grid.SyncGrid();
            return row;
        }

        /// <summary>Inserts an outline row of the given level and returns its node.</summary>
        public Node InsertNode(int index, int level)
        {
            Row row = Insert(index);
            row.isNode = true;
            row.level = level;
            return row.Node;
        }
    }

    public class ColumnCollection : RowColCollection
    {
        internal ColumnCollection(C1FlexGrid grid) : base(grid, 1) { }
        internal override RowCol Create() => new Column();

        public Column this[int index] => (Column)items[index];

        /// <summary>Throws ArgumentException when no column has this name.</summary>
        public Column this[string name]
        {
            get
            {
                int i = IndexOf(name);
                if (i < 0) throw new ArgumentException("No column named '" + name + "'.");
                return this[i];
            }
        }

        public override int DefaultSize { get => defaultSize > 0 ? defaultSize : 100; set => base.DefaultSize = value; }

        public int IndexOf(string name)
        {
            for (int i = 0; i < items.Count; i++) if (((Column)items[i]).Name == name) return i;
            return -1;
        }

        public bool Contains(string name) => IndexOf(name) >= 0;

        public Column Add() => Insert(Count);

        public Column Insert(int index)
        {
            var col = new Column();
            InsertItem(index, col);
            grid.SyncGrid();
            return col;
        }
    }

    /// <summary>
    /// An outline row seen as a tree node. A node's children are the rows below it up to the next
    /// node of the same or a lower level; rows that are not nodes belong to the node above them.
    /// </summary>
    public class Node
    {
        readonly Row row;
        internal Node(Row row) { this.row = row; }

        public Row Row => row;
        C1FlexGrid Grid => row.grid;

        public int Level
        {
            get => row.level;
            set { row.level = value; Grid?.Invalidate(); }
        }

        public bool Collapsed
        {
            get => row.collapsed;
            set { if (row.collapsed == value) return; row.collapsed = value; Grid.ShowChildren(row); }
        }

        public bool Expanded { get => !Collapsed; set => Collapsed = !value; }

        public bool HasChildren => Next(row.index) is Row r && Depth(r) > row.level;

        static int Depth(Row r) => r.isNode ? r.level : int.MaxValue;
        Row Next(int i) => i + 1 < Grid.Rows.Count ? Grid.Rows[i + 1] : null;

        public Node GetNode(NodeTypeEnum type)
        {
            var rows = Grid.Rows;
            int i = row.index, lv = row.level;
            switch (type)
            {
                case NodeTypeEnum.Parent:
                    for (int j = i - 1; j >= rows.Fixed; j--)
                        if (rows[j].isNode && rows[j].level < lv) return rows[j].Node;
                    return null;
                case NodeTypeEnum.FirstChild:
                case NodeTypeEnum.LastChild:
                    Row found = null;
                    int childLevel = -1;
                    for (int j = i + 1; j < rows.Count && Depth(rows[j]) > lv; j++)
                    {
                        if (!rows[j].isNode) continue;
                        if (childLevel < 0) childLevel = rows[j].level;
                        if (rows[j].level != childLevel) continue;
                        found = rows[j];
                        if (type == NodeTypeEnum.FirstChild) break;
                    }
                    return found?.Node;
                case NodeTypeEnum.NextSibling:
                    for (int j = i + 1; j < rows.Count; j++)
                        if (rows[j].isNode && rows[j].level <= lv) return rows[j].level == lv ? rows[j].Node : null;
                    return null;
                case NodeTypeEnum.PreviousSibling:
                    for (int j = i - 1; j >= rows.Fixed; j--)
                        if (rows[j].isNode && rows[j].level <= lv) return rows[j].level == lv ? rows[j].Node : null;
                    return null;
                case NodeTypeEnum.FirstSibling:
                    Node s = this;
                    for (Node t; (t = s.GetNode(NodeTypeEnum.PreviousSibling)) != null;) s = t;
                    return s;
            }
            return null;
        }
    }

    /// <summary>How outline rows are shown: the column that carries the tree and its indent.</summary>
    public class GridTree
    {
        readonly C1FlexGrid grid;
        int column = -1, indent = 16;
        internal GridTree(C1FlexGrid grid) { this.grid = grid; }
        public int Column { get => column; set { column = value; grid.Invalidate(); } }
        public int Indent { get => indent; set { indent = value; grid.Invalidate(); } }
        public Image NodeImageCollapsed { get; set; }
        public Image NodeImageExpanded { get; set; }
    }
}
