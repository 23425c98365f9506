using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;
using C1.Win.C1FlexGrid;

namespace AlleVia.SMAP.Controls
{
	/// <summary>A view that can export its table.</summary>
	public interface I_TableReportViewer
	{
		void Export(ExportTableModel expTable, string fileName);
	}

	/// <summary>Helpers for grids of property reports, whose property columns are named by the property ID.</summary>
	public static class BasePropView
	{
		public static int GetPropID(string colName) => BasePropReport.GetPropID(colName);
		public static int GetPropID(Column col) => GetPropID(col.Name);
	}

	/// <summary>
	/// The documents of a document report (DocGroupReport), one row per document, optionally as a
	/// tree (TreeLevelColumn gives each row's level, TreeDataColumn the column the tree is drawn in).
	/// </summary>
	public class DocumentListView : ReportGrid, I_DocumentListViewer, I_TableReportViewer
	{
		/// <summary>When set, the first document is selected after loading if none was.</summary>
		public static bool AllowSelectFirst = true;

		private CellStyle boldStyle;
		private CellStyle notEditableStyle;
		private Dictionary<string, int> savedWidths = new Dictionary<string, int>();

		public event EventHandler SelectedDoubleClick;

		public DocumentListView()
		{
			IDColumnName = DocGroupReport.COLUMN_ID_NAME;
		}

		/// <summary>Columns that cannot be dragged.</summary>
		public List<string> NonMovableColumns { get; } = new List<string>();
		[DefaultValue("")]
		public string TreeDataColumn { get; set; } = "";
		[DefaultValue("")]
		public string TreeLevelColumn { get; set; } = "";
		/// <summary>Hidden columns that are exported all the same.</summary>
		public string[] ExtraExportableColumns { get; set; } = new string[0];
		/// <summary>Property classes whose columns are not shown.</summary>
		public PROP_CLASS[] HidePropClasses { get; set; } = new PROP_CLASS[0];
		/// <summary>Draws cells that cannot be edited in gray.</summary>
		[DefaultValue(false)]
		public bool MarkNotEditableByColor { get; set; }
		[DefaultValue(false)]
		public bool MarkStatusByColor { get; set; }

		protected CellStyle BoldStyle => boldStyle ?? (boldStyle = NewStyle("BOLD_DLV", s => s.Font = new Font(Font, FontStyle.Bold)));
		private CellStyle NotEditableStyle => notEditableStyle ?? (notEditableStyle = NewStyle("NOTEDIT_DLV", s => s.ForeColor = Color.Gray));

		private CellStyle NewStyle(string name, Action<CellStyle> set)
		{
			CellStyle s = Styles.Add(name, Styles.Normal);
			set(s);
			return s;
		}

		public override bool IsDataSourceSupported(object value) => value is DocGroupReport;

		protected override void SetUpColumns()
		{
			base.SetUpColumns();
			foreach (Column c in Cols)
			{
				c.AllowDragging = !NonMovableColumns.Contains(c.Name);
				int id = BasePropView.GetPropID(c);
				if (id > 0 && DBCache.Properties[id] is I_Property p && HidePropClasses.Contains(p.SmapType))
					c.Visible = false;
				if (savedWidths.TryGetValue(c.Name, out int w))
					c.Width = w;
			}
			if (Cols.Contains(TreeDataColumn))
				Tree.Column = Cols[TreeDataColumn].Index;
		}

		protected override void SetGrid_NEW()
		{
			base.SetGrid_NEW();
			if (AllowSelectFirst && SelectedID == 0)
				TrySelectFirstDocument();
		}

		protected override void LoadRow(DataRow row, int iRow)
		{
			if (TreeLevelColumn.Length > 0 && row.Table.Columns.Contains(TreeLevelColumn))
				LoadNode(row, iRow);
			else
				base.LoadRow(row, iRow);
		}

		/// <summary>Loads a row as a tree node whose level comes from TreeLevelColumn.</summary>
		protected virtual Node LoadNode(DataRow row, int iRow)
		{
			base.LoadRow(row, iRow);
			Rows[iRow].IsNode = true;
			Node n = Rows[iRow].Node;
			n.Level = Convert.ToInt32(row[TreeLevelColumn]);
			return n;
		}

		protected override CellStyle GetCustomCellStyle(int row, int col, bool isAlter)
		{
			CellStyle s = base.GetCustomCellStyle(row, col, isAlter);
			if (s == null && MarkNotEditableByColor && !(Rows[row].AllowEditing && Cols[col].AllowEditing))
				s = NotEditableStyle;
			return s;
		}

		/// <summary>A table column is exported when it is shown or listed in ExtraExportableColumns.</summary>
		protected virtual bool IsExportColumn(DataColumn dCol)
		{
			return (Cols.Contains(dCol.ColumnName) && Cols[dCol.ColumnName].Visible) || ExtraExportableColumns.Contains(dCol.ColumnName);
		}

		public void Export(ExportTableModel expTable, string fileName)
		{
			DataColumn[] cols = Table.Columns.Cast<DataColumn>().Where(IsExportColumn).ToArray();
			var rows = new List<string[]>();
			for (int r = Rows.Fixed; r < Rows.Count; r++)
				if (Rows[r].Visible && Rows[r].UserData is DataRow dr)
					rows.Add(Array.ConvertAll(cols, c => Convert.ToString(dr[c])));
			expTable.Write(fileName, Array.ConvertAll(cols, c => c.Caption), rows);
		}

		/// <summary>Puts the rows of the listed IDs first, in the order of the list.</summary>
		public void SortByList(IList<int> lIDs)
		{
			var data = new List<DataRow>();
			for (int r = Rows.Fixed; r < Rows.Count; r++)
				data.Add((DataRow)Rows[r].UserData);
			bool redraw = Redraw;
			Redraw = false;
			Rows.Count = Rows.Fixed;
			foreach (DataRow dr in data.OrderBy(d => { int i = lIDs.IndexOf(Convert.ToInt32(d[IDColumnName])); return i < 0 ? int.MaxValue : i; }))
				LoadRow(dr, Rows.Add().Index);
			ApplyRowStyles();
			Redraw = redraw;
		}

		/// <summary>Drops the edits made since loading and shows the report's values again.</summary>
		public void UndoAllChanges()
		{
			Table?.RejectChanges();
			SetGrid_NEW();
		}

		public void TrySelectFirstDocument()
		{
			for (int r = Rows.Fixed; r < Rows.Count; r++)
				if (Rows[r].Visible)
				{
					Select(r, Math.Max(Col, Cols.Fixed));
					return;
				}
		}

		/// <summary>Selects and returns the document when the list holds exactly one, else returns null.</summary>
		public DBDocument TrySelectDocument()
		{
			int[] ids = GetVisibleIDs();
			if (ids.Length != 1)
				return null;
			SelectedID = ids[0];
			return (DBDocument)((I_DocEnumerable)DataSource_NEW.DataSource)[ids[0]];
		}

		/// <summary>Selects the document and returns the ID selected then.</summary>
		public int SelectDoc(int docID)
		{
			SelectedID = docID;
			return SelectedID;
		}

		/// <summary>Selects the first of the documents the list holds; -1 when it holds none of them.</summary>
		public int SelectDoc(int[] docIDs)
		{
			foreach (int id in docIDs)
				if (ContainsID(id)) return SelectDoc(id);
			return -1;
		}

		public int GetCount() => GetVisibleIDs().Length;

		public int[] GetVisibleIDs()
		{
			var ids = new List<int>();
			for (int r = Rows.Fixed; r < Rows.Count; r++)
				if (Rows[r].Visible) ids.Add(GetRowID(r));
			return ids.ToArray();
		}

		/// <summary>Keeps the column widths under the project name.</summary>
		public void SaveSetting(string projName)
		{
			FormSet.SaveIt(projName, Name + ".Widths", string.Join(";", Cols.Cast<Column>().Where(c => c.Index >= Cols.Fixed).Select(c => c.Name + "=" + c.WidthDisplay)));
		}

		public void LoadSetting(string projName)
		{
			foreach (string pair in FormSet.GetIt2(projName, Name + ".Widths", "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
			{
				int eq = pair.LastIndexOf('=');
				savedWidths[pair.Substring(0, eq)] = int.Parse(pair.Substring(eq + 1));
			}
			SetGrid_NEW();
		}

		protected override void OnDoubleClick(EventArgs e)
		{
			base.OnDoubleClick(e);
			if (ValidateRowIdx(MouseRow))
				SelectedDoubleClick?.Invoke(this, e);
		}
	}

	/// <summary>Writes a table (a header line and rows of texts) to a file in one format.</summary>
	public abstract class ExportTableModel
	{
		public void Write(string fileName, string[] header, IEnumerable<string[]> rows)
		{
			using (var w = new System.IO.StreamWriter(fileName, false, System.Text.Encoding.UTF8))
			{
				WriteTable(w, header, rows);
			}
		}

		/// <summary>Writes the shown columns and rows of a grid.</summary>
		public void ExportBaseView(string fileName, C1FlexGrid grid)
		{
			int[] cols = Enumerable.Range(grid.Cols.Fixed, grid.Cols.Count - grid.Cols.Fixed).Where(c => grid.Cols[c].Visible).ToArray();
			var rows = Enumerable.Range(grid.Rows.Fixed, grid.Rows.Count - grid.Rows.Fixed).Where(r => grid.Rows[r].Visible)
				.Select(r => Array.ConvertAll(cols, c => grid.GetDataDisplay(r, c)));
			Write(fileName, Array.ConvertAll(cols, c => grid.Cols[c].Caption), rows);
		}

		protected abstract void WriteTable(System.IO.TextWriter w, string[] header, IEnumerable<string[]> rows);
	}

	/// <summary>An HTML table.</summary>
	public class ExportTableHTML : ExportTableModel
	{
		protected override void WriteTable(System.IO.TextWriter w, string[] header, IEnumerable<string[]> rows)
		{
			w.WriteLine("<html><head><meta charset=\"utf-8\"></head><body><table border=\"1\">");
			w.WriteLine("<tr>" + string.Concat(header.Select(h => "<th>" + System.Net.WebUtility.HtmlEncode(h) + "</th>")) + "</tr>");
			foreach (string[] row in rows)
				w.WriteLine("<tr>" + string.Concat(row.Select(v => "<td>" + System.Net.WebUtility.HtmlEncode(v) + "</td>")) + "</tr>");
			w.WriteLine("</table></body></html>");
		}
	}

	/// <summary>Tab-separated text, one line per row.</summary>
	public class ExportTableTXT : ExportTableModel
	{
		protected override void WriteTable(System.IO.TextWriter w, string[] header, IEnumerable<string[]> rows)
		{
			w.WriteLine(string.Join("\t", header));
			foreach (string[] row in rows)
				w.WriteLine(string.Join("\t", row));
		}
	}
}
