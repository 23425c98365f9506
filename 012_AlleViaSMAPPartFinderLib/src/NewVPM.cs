using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>
	/// The parts of a category as characteristics: one per property column of the report, with the
	/// values the parts have. Choosing values hides the parts that do not match (the report's
	/// visible column); when one part is left it is the selected one.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public class NewVPM : AlleVia.SMAP.Controls.VPMGrid, I_DocumentListViewer
	{
		protected DocGroupReport mReport;
		protected int selID;
		protected CheckState sortingType;
		internal readonly CheckBox ctrlShowAlternatives = new CheckBox { Name = "chkShowAlternatives", Width = 140, Text = "Show alternatives" };

		public event EventHandler SelectedIDChanged;

		public NewVPM()
		{
			Controls.Add(ctrlShowAlternatives);
			ctrlShowAlternatives.CheckedChanged += (s, e) => RebindGrid();
			SelectionChanged += (s, e) => SetSelectedID(mReport.GetSingleVisibleID());
		}

		public new DocGroupReport DataSource
		{
			get { return mReport; }
			set
			{
				if (mReport != null)
				{
					mReport.EndLoadData -= Report_EndLoadData;
					mReport.AfterReportDataChanged -= Report_EndLoadData;
				}
				mReport = value;
				if (mReport != null)
				{
					mReport.EndLoadData += Report_EndLoadData;
					mReport.AfterReportDataChanged += Report_EndLoadData;
				}
			}
		}

		I_Report_NEW I_ReportViewer.DataSource
		{
			get { return mReport; }
			set { DataSource = (DocGroupReport)value; }
		}

		public bool ShowAltChecked
		{
			get { return ctrlShowAlternatives.Checked; }
			set { ctrlShowAlternatives.Checked = value; }
		}

		/// <summary>The order of the values: Unchecked by number, Checked by text, Indeterminate as the parts come.</summary>
		public CheckState SortingType
		{
			get { return sortingType; }
			set
			{
				sortingType = value;
				dvVPM.Sort = value == CheckState.Checked ? "OrdCharact, Allowed DESC, StrVal"
					: value == CheckState.Indeterminate ? "OrdCharact, Allowed DESC" : "OrdCharact, Allowed DESC, NumVal0, NumVal1, StrVal";
				RebindGrid();
			}
		}

		public int SelectedID
		{
			get { return selID; }
			set
			{
				DataRow row = mReport?.GetRow(value);
				if (row == null) return;
				int iRow = GetSourceTable().Rows.IndexOf(row);
				foreach (VPMSet.CharactRow rowCharact in vpmsSet.Charact)
					rowCharact.SelVal = GetStrValue(iRow, rowCharact.ID);
				Actualize(true);
			}
		}

		public int[] SelectedIDs => selID > 0 ? new[] { selID } : new int[0];

		public bool ContainsID(int ID) => mReport?.GetRow(ID) != null;

		public int GetCount() => GetVisibleIDs().Length;

		public int[] GetVisibleIDs() => mReport == null ? new int[0]
			: mReport.Table.Rows.Cast<DataRow>().Where(DocGroupReport.GetDocVisible).Select(r => Convert.ToInt32(r[DocGroupReport.COLUMN_ID_NAME])).ToArray();

		protected void SetSelectedID(int id)
		{
			if (id == selID) return;
			selID = id;
			SelectedIDChanged?.Invoke(this, EventArgs.Empty);
		}

		/// <summary>The check box sits in the bottom left corner.</summary>
		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
			ctrlShowAlternatives.Location = new System.Drawing.Point(2, ClientSize.Height - ctrlShowAlternatives.Height - 2);
		}

		private void Report_EndLoadData(object sender, EventArgs e)
		{
			RebindData();
			RebindGrid();
		}

		protected override DataTable GetSourceTable() => mReport.Table;

		protected override bool ValidateSources() => mReport?.Table != null;

		protected override int GetPropID(DataColumn propCol) => BasePropReport.GetPropID(propCol);

		protected override DataColumn GetPropCol(int propID) => mReport.DataDisplayColumn(propID);

		protected override DataColumn GetNum0Col(int propID) => mReport.IsSortDouble(propID) ? mReport.DataNum0Column(propID) : null;

		/// <summary>Only the characteristics of the parts (SMAP properties, type below 300) are offered.</summary>
		protected override bool IsValidProp(int propID) => propID > 0 && mReport.ContainsProp(propID) && DBCache.Properties[propID].SmapType < AlleVia.Common.Streams.PROP_CLASS.STANDARD;

		protected override void OnSetAllowance(DataRow row, bool allow) => DocGroupReport.SetDocVisible(row, allow);

		/// <summary>The values no part with the other chosen values has (the alternatives) stay folded unless shown.</summary>
		protected override void OnBeforeRebindGrid()
		{
			base.OnBeforeRebindGrid();
			foreach (VPMSet.CharactRow rowCharact in vpmsSet.Charact)
				rowCharact.DisAllowCollapsed = !ShowAltChecked;
		}
	}
}
