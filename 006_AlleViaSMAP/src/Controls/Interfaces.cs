using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Controls
{
	/// <summary>
	/// A control whose visibility and docking a container manages: it announces visibility before
	/// it changes and lets docking be vetoed.
	/// </summary>
	public interface I_VisibilityManageable
	{
		DockStyle Dock { get; set; }
		bool Visible { get; set; }
		Size MinSize { get; set; }
		void ManageVisibility();
		event EventHandler VisibleChanged;
		event EventHandler VisibleChanging;
		event EventHandler DockChanged;
		event DockChangingEventHandler DockChanging;
	}

	public delegate void DockChangingEventHandler(object sender, DockEventArgs e);

	/// <summary>The docking about to be applied; a handler sets Cancel to keep the current one.</summary>
	public class DockEventArgs : EventArgs
	{
		public DockEventArgs(DockStyle dock, bool cancel)
		{
			Dock = dock;
			Cancel = cancel;
		}

		public DockStyle Dock { get; }
		public bool Cancel { get; set; }
	}

	/// <summary>A switch that shows one of several bound controls.</summary>
	public interface I_Switch
	{
		void Init();
		void AddControl(Control ctr);
		void RemoveControl(Control ctr);
		void SwitchTo(Control ctr);
		event ControlChangedEventHandler ControlChanged;
	}

	public delegate void ControlChangedEventHandler(Control ctr);

	/// <summary>A view that shows the rows of a report, each row identified by an ID.</summary>
	public interface I_ReportViewer
	{
		I_Report_NEW DataSource { get; set; }
		bool ContainsID(int ID);
	}

	/// <summary>A view that selects categories and keeps in step with other category views.</summary>
	public interface I_CategoryViewer_NEW : I_ReportViewer
	{
		BranchVer SelectedBranchVer { get; }
		int SelectedID { get; set; }
		int[] SelectedIDs { get; }
		event EventHandler SelectedIDChanged;
		event EventHandler SelectedBranchVerChanged;
	}

	/// <summary>A view that lists documents of a report and selects them by ID.</summary>
	public interface I_DocumentListViewer : I_ReportViewer
	{
		int SelectedID { get; set; }
		int[] SelectedIDs { get; }
		int GetCount();
		int[] GetVisibleIDs();
		event EventHandler SelectedIDChanged;
	}

	/// <summary>A view of documents that tracks the selected one.</summary>
	public interface I_DocumentsView
	{
		I_DocEnumerable DocumentSource { get; }
		IReadList DocumentList { get; }
		int SelectedDocumentID { get; }
		int[] SelectedDocumentIDs { get; }
		int SelectedListIndex { get; set; }
		DocumentsViewMenu DocumentMenu { get; }
		event EventHandler SelectedDocumentChanged;
		event EventHandler DocumentSourceChanged;
	}

	/// <summary>A read-only list.</summary>
	public interface IReadList : IEnumerable
	{
		int Count { get; }
		object this[int index] { get; }
		bool Contains(object value);
	}

	/// <summary>The data rows of a grid as a read-only list of their UserData, index 0 being the first row below the fixed ones.</summary>
	public class FlexList : IReadList
	{
		protected readonly C1.Win.C1FlexGrid.C1FlexGrid grid;

		public FlexList(C1.Win.C1FlexGrid.C1FlexGrid grid)
		{
			this.grid = grid;
		}

		public int Count => grid.Rows.Count - grid.Rows.Fixed;

		public virtual object this[int index] => grid.Rows[grid.Rows.Fixed + index].UserData;

		public virtual bool Contains(object value)
		{
			for (int i = 0; i < Count; i++)
				if (Equals(this[i], value)) return true;
			return false;
		}

		public IEnumerator GetEnumerator()
		{
			for (int i = 0; i < Count; i++)
				yield return this[i];
		}
	}
}
