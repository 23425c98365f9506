using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;
using C1.Win.C1FlexGrid;

namespace AlleVia.SMAP.Controls
{
	/// <summary>
	/// Shows the table of a report, one row per table row and one column per table column (helper
	/// columns hidden); a row is known by the value of its ID column. Edits go back to the table.
	/// </summary>
	public class ReportGrid : BaseGrid, I_ReportViewer
	{
		public enum AutoCompleteEnum { NONE, COLUMN }

		/// <summary>A cell known by the row's ID and the column's name, so it survives sorting and reloading.</summary>
		public class CellID
		{
			public CellID(int id, string colName)
			{
				ID = id;
				ColName = colName;
			}

			public int ID { get; }
			public string ColName { get; }
			public override bool Equals(object obj) => obj is CellID c && c.ID == ID && c.ColName == ColName;
			public override int GetHashCode() => ID ^ (ColName ?? "").GetHashCode();
		}

		protected string idColName = "";
		protected I_Report_NEW mReport;
		/// <summary>Set by subclasses while they apply a selection that came from elsewhere.</summary>
		protected bool suppressIDChangeEvent;
		private int oldID;
		private bool loading;
		private string sortedColName = "";

		public event EventHandler SelectedIDChanged;
		/// <summary>Raised after the grid was filled from the report.</summary>
		public event EventHandler GridSet;
		/// <summary>Raised for each column as it is set up (Col is its index).</summary>
		public event RowColEventHandler GridColSet;

		/// <summary>Name prefixes of the report columns that are not shown.</summary>
		public List<string> HideColumns { get; } = new List<string> { TableReport_NEW.COLUMN_VIEW_PREF, TableReport_NEW.COLUMN_NUM0_PREF, BasePropReport.GetNoUnitColName(""), BasePropReport.GetIsNumColName(""), DocGroupReport.COLUMN_VISIBLE_NAME };

		[DefaultValue("")]
		public string IDColumnName
		{
			get => idColName;
			set => idColName = value ?? "";
		}

		[DefaultValue(false)]
		public bool AllowFiltering { get; set; }

		[DefaultValue(false)]
		public bool HandleSort { get; set; }

		[DefaultValue(AutoCompleteEnum.NONE)]
		public AutoCompleteEnum AutoCompleteText { get; set; }

		/// <summary>Cells drawn highlighted, such as the cells a search found.</summary>
		[Browsable(false)]
		public IDictionary<CellID, CellID> MarkedCells { get; set; }

		/// <summary>The column the rows are sorted by, "" while they are in the report's order.</summary>
		[Browsable(false)]
		public string SortedColName => sortedColName;

		protected DataTable Table => (mReport as TableReport_NEW)?.Table;

		[DefaultValue(typeof(I_Report_NEW), null)]
		public virtual I_Report_NEW DataSource_NEW
		{
			get => mReport;
			set
			{
				if (value != null && !IsDataSourceSupported(value))
					throw new WrongDataSourceException();
				if (mReport != null)
				{
					mReport.EndLoadData -= Report_DataChanged;
					mReport.AfterReportDataChanged -= Report_DataChanged;
				}
				mReport = value;
				if (mReport != null)
				{
					mReport.EndLoadData += Report_DataChanged;
					mReport.AfterReportDataChanged += Report_DataChanged;
				}
				// Filled once the setter (and a subclass's override of it) has returned.
				gridPending = true;
				if (IsHandleCreated)
					BeginInvoke(new Action(SetGridIfPending));
			}
		}

		private bool gridPending;

		private void SetGridIfPending()
		{
			if (gridPending)
				SetGrid_NEW();
		}

		protected override void OnHandleCreated(EventArgs e)
		{
			base.OnHandleCreated(e);
			SetGridIfPending();
		}

		I_Report_NEW I_ReportViewer.DataSource
		{
			get => DataSource_NEW;
			set => DataSource_NEW = value;
		}

		public virtual bool IsDataSourceSupported(object value) => value is TableReport_NEW;

		private void Report_DataChanged(object sender, EventArgs e) => SetGrid_NEW();

		public bool ContainsID(int ID) => FindRowID(ID) >= 0;

		/// <summary>The ID of the current row, 0 when no row is current.</summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int SelectedID
		{
			get => ValidateRowIdx(Row) ? GetRowID(Row) : 0;
			set
			{
				int r = FindRowID(value);
				if (r >= 0) Select(r, Math.Max(Col, Cols.Fixed));
				else Row = -1;
			}
		}

		/// <summary>The IDs of the rows in the selection.</summary>
		[Browsable(false)]
		public int[] SelectedIDs
		{
			get
			{
				var ids = new List<int>();
				CellRange sel = Selection;
				for (int r = Math.Max(sel.TopRow, Rows.Fixed); r <= sel.BottomRow && r < Rows.Count; r++)
					if (Rows[r].Visible) ids.Add(GetRowID(r));
				return ids.ToArray();
			}
		}

		protected int GetRowID(int row) => Convert.ToInt32(this[row, idColName]);

		protected int FindRowID(int id)
		{
			if (!Cols.Contains(idColName)) return -1;
			for (int r = Rows.Fixed; r < Rows.Count; r++)
				if (GetRowID(r) == id) return r;
			return -1;
		}

		/// <summary>True for a data row of the grid.</summary>
		protected bool ValidateRowIdx(int row) => row >= Rows.Fixed && row < Rows.Count;

		public void SetGrid() => SetGrid_NEW();

		/// <summary>Fills the grid from the report's table and keeps the selected row.</summary>
		protected virtual void SetGrid_NEW()
		{
			gridPending = false;
			int id = SelectedID;
			bool redraw = Redraw;
			Redraw = false;
			sortedColName = "";
			Rows.Count = Rows.Fixed;
			Cols.Count = Cols.Fixed;
			if (Table != null)
			{
				SetUpColumns();
				foreach (DataRowView v in Table.DefaultView)
					LoadRow(v.Row, Rows.Add().Index);
			}
			ApplyRowStyles();
			Redraw = redraw;
			GridSet?.Invoke(this, EventArgs.Empty);
			loading = true;
			SelectedID = id;
			loading = false;
			oldID = SelectedID;
		}

		/// <summary>One grid column per table column.</summary>
		protected virtual void SetUpColumns()
		{
			foreach (DataColumn dc in Table.Columns)
			{
				Column c = Cols.Add();
				c.Name = dc.ColumnName;
				c.DataType = dc.DataType;
				c.Visible = dc.ColumnName != idColName && !HideColumns.Exists(p => dc.ColumnName.StartsWith(p, StringComparison.Ordinal));
				SetGridColHeader(c);
				GridColSet?.Invoke(this, new RowColEventArgs(-1, c.Index));
			}
		}

		protected virtual void SetGridColHeader(Column col)
		{
			col.Caption = Table.Columns[col.Name].Caption;
		}

		/// <summary>Copies a table row into a grid row; the row keeps the table row as UserData.</summary>
		protected virtual void LoadRow(DataRow row, int iRow)
		{
			Rows[iRow].UserData = row;
			for (int c = Cols.Fixed; c < Cols.Count; c++)
				this[iRow, c] = row.IsNull(Cols[c].Name) ? null : row[Cols[c].Name];
		}

		/// <summary>Gives each data row its style and each cell its custom style.</summary>
		protected void ApplyRowStyles()
		{
			for (int r = Rows.Fixed; r < Rows.Count; r++)
			{
				DrawRow(null, r);
				for (int c = Cols.Fixed; c < Cols.Count; c++)
					SetCellStyle(r, c, GetCustomCellStyle(r, c, (r - Rows.Fixed) % 2 == 1));
			}
		}

		/// <summary>Styles one row; called for every row after loading and on Refresh.</summary>
		protected virtual void DrawRow(PaintEventArgs e, int row)
		{
		}

		/// <summary>The style of one cell, or null for the row's style; marked cells are highlighted.</summary>
		protected virtual CellStyle GetCustomCellStyle(int row, int col, bool isAlter)
		{
			if (MarkedCells == null || !Cols.Contains(idColName) || !MarkedCells.ContainsKey(new CellID(GetRowID(row), Cols[col].Name)))
				return null;
			return Styles.Highlight;
		}

		public override void Refresh()
		{
			bool redraw = Redraw;
			Redraw = false;
			ApplyRowStyles();
			Redraw = redraw;
			base.Refresh();
		}

		/// <summary>Shows every row again.</summary>
		public void ResetColumnFilter()
		{
			for (int r = Rows.Fixed; r < Rows.Count; r++)
				Rows[r].Visible = true;
		}

		/// <summary>Puts the rows back into the report's order.</summary>
		public void Unsort() => SetGrid_NEW();

		protected override void OnAfterSort(SortColEventArgs e)
		{
			sortedColName = Cols[e.Col].Name;
			base.OnAfterSort(e);
		}

		protected override void OnAfterEdit(RowColEventArgs e)
		{
			if (ValidateRowIdx(e.Row) && Rows[e.Row].UserData is DataRow dr && dr.Table.Columns.Contains(Cols[e.Col].Name))
				dr[Cols[e.Col].Name] = this[e.Row, e.Col] ?? DBNull.Value;
			base.OnAfterEdit(e);
		}

		protected override void OnStartEdit(RowColEventArgs e)
		{
			base.OnStartEdit(e);
			if (AutoCompleteText != AutoCompleteEnum.COLUMN || !(Editor is TextBox tb))
				return;
			var src = new AutoCompleteStringCollection();
			for (int r = Rows.Fixed; r < Rows.Count; r++)
				src.Add(GetDataDisplay(r, e.Col));
			tb.AutoCompleteCustomSource = src;
			tb.AutoCompleteSource = AutoCompleteSource.CustomSource;
			tb.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
		}

		protected override void OnRowColChange(EventArgs e)
		{
			base.OnRowColChange(e);
			int id = SelectedID;
			if (!loading && id != oldID)
			{
				oldID = id;
				OnRowIDChanged(EventArgs.Empty);
			}
		}

		protected virtual void OnRowIDChanged(EventArgs e)
		{
			SelectedIDChanged?.Invoke(this, e);
		}
	}
}
