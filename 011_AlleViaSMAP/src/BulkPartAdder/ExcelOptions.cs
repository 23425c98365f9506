using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.BulkPartAdder
{
	/// <summary>
	/// Wizard panel of the worksheet input: the parts are the rows of the active sheet of the
	/// active Excel workbook, below a first row of column names. Each row becomes a part, and its
	/// cells the input values that the part grid maps to the part's fields.
	/// </summary>
	public class ExcelOptions : ControlC, I_SingleLangConsumer
	{
		internal LabelC lblSheet;
		internal DataGridView dgvSheet;
		protected SingleLangEditReport er;

		public ExcelOptions()
		{
			lblSheet = new LabelC { Name = "lblSheet", Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right, Location = new Point(4, 6), Size = new Size(440, 18) };
			dgvSheet = new DataGridView { Name = "dgvSheet", Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right, Location = new Point(4, 28), Size = new Size(440, 180), ReadOnly = true, AllowUserToAddRows = false };
			Controls.AddRange(new Control[] { lblSheet, dgvSheet });
			Name = "ExcelOptions";
			Size = new Size(448, 212);
		}

		public SingleLangEditReport Report
		{
			get { return er; }
			set { er = value; }
		}

		public void RebindReport()
		{
			dgvSheet.DataSource = er.DataSource.InputMap;
		}

		public bool UpdateReport(bool onPrev)
		{
			return true;
		}

		/// <summary>
		/// Reads the active sheet into the parts and their input values. False when no workbook is
		/// open in Excel or its active sheet has no column names.
		/// </summary>
		public bool LoadExcel()
		{
			ExcelMan xls;
			ExcelMan.Book book;
			try
			{
				xls = new ExcelMan(false);
				book = xls.ActiveBook;
			}
			catch (Exception)
			{
				return false;
			}
			ExcelMan.Sheet sheet = book?.ActiveSheet;
			if (sheet == null)
				return false;
			var cols = new List<string>();
			for (int c = 1; sheet[1, c].Length > 0; c++)
				cols.Add(sheet[1, c]);
			if (cols.Count == 0)
				return false;

			MultiInfo mi = er.DataSource;
			mi.ClearVars();
			mi.InputMap.Clear();
			for (int i = mi.InputMap.Columns.Count - 1; i >= 0; i--)
				if (mi.InputMap.Columns[i] != mi.InputMap.idVarColumn)
					mi.InputMap.Columns.RemoveAt(i);
			foreach (string col in cols)
				if (!mi.InputMap.Columns.Contains(col))
					mi.InputMap.Columns.Add(col, typeof(string));
			// Rows are read up to the first empty one.
			for (int r = 2; ; r++)
			{
				var vals = new string[cols.Count];
				bool empty = true;
				for (int c = 0; c < cols.Count; c++)
				{
					vals[c] = sheet[r, c + 1];
					empty &= vals[c].Length == 0;
				}
				if (empty)
					break;
				mi.VarDef.AddVarDefRow(r - 2, "1", "", "", "", "");
				MultiInfoSet.InputMapRow row = mi.InputMap.NewInputMapRow();
				row.idVar = r - 2;
				for (int c = 0; c < cols.Count; c++)
					row[cols[c]] = vals[c];
				mi.InputMap.Rows.Add(row);
			}
			lblSheet.Text = book.Name + " - " + sheet.Name;
			mi.OnVarsChanged();
			return true;
		}
	}
}
