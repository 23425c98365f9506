/*
 * Lets the user pick a Content Center family and its rows through InventorContentCenterForm, then
 * turns those rows into the report's parts. SelectFamily keeps the choice in fields shared with
 * UpdateReport: the family, the 1-based row numbers and the members built from the grid cells,
 * where the i-th member matches the i-th row number. UpdateReport clears the parts. If a family
 * with members was chosen, it then stores the family in the MultiInfo, loads the members and
 * rebuilds InputMap with one row per member.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base.Cad;

namespace AlleVia.SMAP.BulkPartAdder.Inventor
{
	/// <summary>
	/// Wizard panel of the Content Center input: the Content Center dialog picks a family and its
	/// rows; each row becomes a part whose file the family makes when the parts are written.
	/// </summary>
	public class InventorContentCenterOptions : ControlC, I_SingleLangConsumer
	{
		internal LabelC lblFamily;
		internal TextBoxC txtFamily;
		internal ButtonC btnFamily;
		internal ListBox lbxMembers;
		protected SingleLangEditReport er;
		private global::Inventor.ContentFamily family;
		private List<int> rowIndexes;
		private InvUtilities.PartDocumentInfo members;

		public InventorContentCenterOptions()
		{
			lblFamily = new LabelC { Name = "lblFamily", Text = "Content Center family:", Location = new Point(8, 8), Size = new Size(200, 16) };
			txtFamily = new TextBoxC { Name = "txtFamily", ReadOnly = true, Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right, Location = new Point(4, 28), Size = new Size(401, 21) };
			btnFamily = new ButtonC { Name = "btnFamily", Text = "...", Anchor = AnchorStyles.Top | AnchorStyles.Right, Location = new Point(404, 28), Size = new Size(25, 21) };
			lbxMembers = new ListBox { Name = "lbxMembers", IntegralHeight = false, Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right, Location = new Point(4, 60), Size = new Size(425, 171) };
			Controls.AddRange(new Control[] { lblFamily, txtFamily, btnFamily, lbxMembers });
			Name = "InventorContentCenterOptions";
			Size = new Size(433, 239);
			btnFamily.Click += (s, e) => SelectFamily();
		}

		public SingleLangEditReport Report
		{
			get { return er; }
			set
			{
				er = value;
				RebindReport();
			}
		}

		public void RebindReport()
		{
			// The static name is shared by every instance, so this shows the last family written
			// to a report, not this panel's pick.
			txtFamily.Text = SingleLangEditReport.m_InvContentCenterSelCatStr;
		}

		/// <summary>Shows the Content Center dialog and keeps the family and the rows chosen there.</summary>
		internal void SelectFamily()
		{
			using (var frm = new InventorContentCenterForm())
			{
				// A cancelled dialog, or a selection that is not a family, leaves the earlier
				// choice as it was.
				if (frm.ShowDialog(FindForm()) != DialogResult.OK || !(frm.m_familiesListViewLastSelItem?.Tag is global::Inventor.ContentFamily))
					return;
				family = (global::Inventor.ContentFamily)frm.m_familiesListViewLastSelItem.Tag;
				// Tag 1 means only the selected rows, otherwise the whole table.
				IEnumerable<DataGridViewRow> rows = frm.tableDataGridView.Tag != null
					? frm.tableDataGridView.SelectedRows.Cast<DataGridViewRow>().OrderBy(r => r.Index)
					: frm.tableDataGridView.Rows.Cast<DataGridViewRow>();
				// The sort above puts selected rows in grid order, so the row numbers rise. Each
				// header becomes a property name, and a repeated header keeps the value of its
				// last column, since Add writes into a dictionary.
				string[] heads = frm.tableDataGridView.Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText).ToArray();
				members = new InvUtilities.PartDocumentInfo(family.DisplayName);
				// Each pick replaces the previous members, row numbers and list; for grid rows 0
				// and 3 the row numbers become 1 and 4.
				rowIndexes = new List<int>();
				lbxMembers.Items.Clear();
				foreach (DataGridViewRow r in rows)
				{
					// Empty cells become empty strings, and the first cell is taken as the
					// member's name.
					string[] vals = r.Cells.Cast<DataGridViewCell>().Select(c => Convert.ToString(c.Value)).ToArray();
					// The family's rows are numbered from 1.
					rowIndexes.Add(r.Index + 1);
					members.Add(vals[0], "", heads, vals);
					lbxMembers.Items.Add(vals[0]);
				}
				txtFamily.Text = family.DisplayName;
			}
		}

		public bool UpdateReport(bool onPrev)
		{
			MultiInfo mi = er.DataSource;
			mi.ClearVars();
			// The parts are cleared first, so without a picked family or rows the step still
			// succeeds, leaving no parts.
			if (family == null || members.Count == 0)
				return true;
			SingleLangEditReport.m_InvContentCenterSelCatStr = family.DisplayName;
			mi.m_ContentFamily = family;
			mi.m_ContentFamilyIndexes = rowIndexes;
			mi.LoadVars(members, InputMappingType.ContentCenter);
			mi.InputMap.Clear();
			// Going backwards keeps the indexes of the columns still to visit valid while
			// removing; only idVar survives.
			for (int i = mi.InputMap.Columns.Count - 1; i >= 0; i--)
				if (mi.InputMap.Columns[i] != mi.InputMap.idVarColumn)
					mi.InputMap.Columns.RemoveAt(i);
			foreach (string name in members.GetAllPropertyNames())
				if (!mi.InputMap.Columns.Contains(name))
					mi.InputMap.Columns.Add(name, typeof(string));
			for (int i = 0; i < members.Count; i++)
			{
				MultiInfoSet.InputMapRow row = mi.InputMap.NewInputMapRow();
				// idVar is the member's position, the same order as rowIndexes.
				row.idVar = i;
				foreach (var p in members[i].PropertiesDictionary.Values)
					row[p.Name] = p.Value;
				mi.InputMap.Rows.Add(row);
			}
			return true;
		}
	}
}
