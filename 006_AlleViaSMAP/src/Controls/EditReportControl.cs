/*
 * A toolbar control that edits cell text in an attached ReportGrid. Each operation button sets
 * currOp to one entry of OpClasses and switches the two input panels to the fields that operation
 * reads. RunCommand then drives the chosen IOpClass through Init, GetOperationArea, one
 * ProcessOperation call per visible cell and Finish, writing each returned value back to the grid.
 * Grid events keep the state current: SelChange recomputes input limits and the enabled state of
 * the buttons, and AfterSort resets the selection. The case toggle sets _comparType, which OpFind
 * and OpReplace read through ComparisonType.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.Common;

namespace AlleVia.SMAP.Controls
{
    public partial class EditReportControl
    {
		private ReportGrid _targetGrid;
		/// <summary>
		/// Also stored as OpClasses[0], so find results from the Commit button land in the
		/// dictionary that FoundCells exposes.
		/// </summary>
		protected OpFind mOpFind;
		/// <summary>
		/// Kept out of OpClasses and runs only from btnSync_Click, which puts it in currOp for the
		/// length of one RunCommand.
		/// </summary>
		protected OpFillChars2Custom mOpSync;
		/// <summary>
		/// The order here must match the indexes the button handlers use (0 find … 8 suffix) and
		/// the values of OperationEnum. Reordering entries silently maps a button to the wrong
		/// operation.
		/// </summary>
		protected IOpClass[] OpClasses;
		/// <summary>
		/// Null until a button handler runs. While it is null, IsValidOpArea returns false and
		/// RunCommand returns at once.
		/// </summary>
		protected IOpClass currOp;
		/// <summary>
		/// Starts case-insensitive. OpInsertAfter and OpInsertBefore call IndexOf without it, so
		/// the toggle does not affect them.
		/// </summary>
		private StringComparison _comparType = StringComparison.CurrentCultureIgnoreCase;

		public EditReportControl()
		{
			// Must run first, because every handler below attaches to fields that
			// InitializeComponent creates.
			InitializeComponent();

			rbDelete.CheckedChanged += rbDelete_CheckedChanged;
			rbInsertBefore.CheckedChanged += rbInsertBefore_CheckedChanged;
			rbInsertAt.CheckedChanged += rbInsertAt_CheckedChanged;
			rbReplace.CheckedChanged += rbReplace_CheckedChanged;
			rbInsertAfter.CheckedChanged += rbInsertAfter_CheckedChanged;
			rbFill.CheckedChanged += rbFill_CheckedChanged;
			txtAction.KeyPress += tx_KeyPress;
			txtWhat.KeyPress += tx_KeyPress;
			btnCommit.Click += btnCommit_Click;
			nudIndex.KeyPress += tx_KeyPress;
			rbIndexEnd.CheckedChanged += rbIndexEnd_CheckedChanged;
			nudLength.KeyPress += tx_KeyPress;
			rbFind.CheckedChanged += rbFind_CheckedChanged;
			// The prefix and suffix buttons are wired to Click, not CheckedChanged, so their
			// handlers test Checked themselves after the click.
			rbInsertPrefix.Click += rbInsertPrefix_Click;
			rbInsertSuffix.Click += rbInsertSuffix_Click;
			chkCase.Click += chkCase_Click;
			btnSync.Click += btnSync_Click;

			// Each operation keeps this control and reads its inputs when it runs, so the values
			// in effect at commit time are used, not those at construction.
			mOpFind = new OpFind(this);
			mOpSync = new OpFillChars2Custom(this);
			OpClasses = new IOpClass[]
			{
				mOpFind,
				new OpFill(this),
				new OpReplace(this),
				new OpInsertAfter(this),
				new OpInsertBefore(this),
				new OpInsertAt(this),
				new OpDelete(this),
				new OpInsertPrefix(this),
				new OpInsertSuffix(this)
			};

			rbDelete.Tooltip = Lrs("errbDeleteToolTip", "#");
			rbFill.Tooltip = Lrs("errbFillToolTip", "#");
			rbFind.Tooltip = Lrs("errbFindToolTip", "#");
			rbIndexEnd.Tooltip = Lrs("errbIndexEndToolTip", "#");
			rbIndexPos.Tooltip = Lrs("errbIndexPosToolTip", "#");
			rbInsertAt.Tooltip = Lrs("errbInsertAtToolTip", "#");
			rbInsertBefore.Tooltip = Lrs("errbInsertBeforeToolTip", "#");
			rbInsertPrefix.Tooltip = Lrs("errbInsertPrefixToolTip", "#");
			rbInsertSuffix.Tooltip = Lrs("errbInsertSuffixToolTip", "#");
			btnSync.Tooltip = Lrs("errbtnSyncToolTip", "#");
			rbReplace.Tooltip = Lrs("errbReplaceToolTip", "#");
		}

		/// <summary>
		/// Looks up key in the "AlleVia.SMAP.Controls" section of the shared LRS instance and falls
		/// back to defaultText.
		/// </summary>
		private static string Lrs(string key, string defaultText)
		{
			return Singleton<LRS>.Instance["AlleVia.SMAP.Controls", key, defaultText];
		}

		/// <summary>
		/// The setter unhooks the old grid before hooking the new one. Assigning the same grid
		/// twice therefore leaves a single subscription, and a replaced grid stops driving this
		/// control.
		/// </summary>
		protected ReportGrid mTargetGrid
		{
			get { return _targetGrid; }
			set
			{
				if (_targetGrid != null)
				{
					_targetGrid.AfterSort -= mTargetGrid_AfterSort;
					_targetGrid.SelChange -= mTargetGrid_SelChange;
				}
				_targetGrid = value;
				if (_targetGrid != null)
				{
					_targetGrid.AfterSort += mTargetGrid_AfterSort;
					_targetGrid.SelChange += mTargetGrid_SelChange;
				}
			}
		}

		[System.ComponentModel.DefaultValue(typeof(ReportGrid), null)]
		public ReportGrid TargetGrid
		{
			get { return mTargetGrid; }
			set { mTargetGrid = value; }
		}

		/// <summary>
		/// Keys and values are the same CellID. The contents are rebuilt on every find run, because
		/// OpFind.Init clears them.
		/// </summary>
		public IDictionary<ReportGrid.CellID, ReportGrid.CellID> FoundCells
		{
			get { return mOpFind.CellArray; }
		}

		protected StringComparison ComparisonType
		{
			get { return _comparType; }
		}

		/// <summary>
		/// Like the other handlers, this returns on the unchecked button: CheckedChanged also fires
		/// for the button losing its check. Find reads only txtAction, so the right panel is
		/// disabled.
		/// </summary>
		private void rbFind_CheckedChanged(object sender, EventArgs e)
		{
			if (!rbFind.Checked)
				return;

			swcFindIndex.Enabled = true;
			swcFindIndex.SelectedControl = ccFind;
			lblAction.Text = Lrs("erFindLabel", "#Find:");
			ToolTip1.SetToolTip(txtAction, Lrs("erFindToolTip", "#Find:"));
			swcWhatLength.Enabled = false;
			swcWhatLength.SelectedControl = ccWhat;
			lblWhat.Text = Lrs("erReplaceLabel", "#Replace:");
			ToolTip2.SetToolTip(txtWhat, Lrs("erReplaceToolTip", "#Replace:"));
			btnCommit.Text = Lrs("erFindButton", "#Find");
			btnCommit.Tooltip = Lrs("erFindButtonToolTip", "#Find");
			currOp = OpClasses[0];
			btnCommit.Enabled = IsValidOpArea();
		}

		/// <summary>
		/// Fill ignores any search text and overwrites whole cells with txtWhat, so the find panel
		/// is disabled.
		/// </summary>
		private void rbFill_CheckedChanged(object sender, EventArgs e)
		{
			if (!rbFill.Checked)
				return;

			swcFindIndex.Enabled = false;
			swcFindIndex.SelectedControl = ccFind;
			lblAction.Text = Lrs("erFindLabel", "#Find:");
			ToolTip1.SetToolTip(txtAction, Lrs("erFindToolTip", "#Find:"));
			swcWhatLength.Enabled = true;
			swcWhatLength.SelectedControl = ccWhat;
			lblWhat.Text = Lrs("erFillLabel", "#Find:");
			ToolTip2.SetToolTip(txtWhat, Lrs("erFillToolTip", "#Find:"));
			btnCommit.Text = Lrs("erFillButton", "#Fill");
			btnCommit.Tooltip = Lrs("erFillButtonToolTip", "#Fill");
			currOp = OpClasses[1];
			btnCommit.Enabled = IsValidOpArea();
		}

		/// <summary>
		/// Replace is the only find-panel operation whose tooltips differ per field: txtAction
		/// holds the search text and txtWhat the replacement.
		/// </summary>
		private void rbReplace_CheckedChanged(object sender, EventArgs e)
		{
			if (!rbReplace.Checked)
				return;

			swcFindIndex.Enabled = true;
			swcFindIndex.SelectedControl = ccFind;
			lblAction.Text = Lrs("erFindLabel", "#Find:");
			ToolTip1.SetToolTip(txtAction, Lrs("erReplaceToolTip", "#Replace"));
			swcWhatLength.Enabled = true;
			swcWhatLength.SelectedControl = ccWhat;
			lblWhat.Text = Lrs("erReplaceLabel", "#Replace:");
			ToolTip2.SetToolTip(txtWhat, Lrs("erReplaceByToolTip", "#Replace By"));
			btnCommit.Text = Lrs("erReplaceButton", "#Replace");
			btnCommit.Tooltip = Lrs("erReplaceButtonToolTip", "#Replace");
			currOp = OpClasses[2];
			btnCommit.Enabled = IsValidOpArea();
		}

		/// <summary>
		/// The designer hides rbInsertAfter, rbInsertBefore and rbDelete, so these handlers run
		/// only when code shows or checks those buttons.
		/// </summary>
		private void rbInsertAfter_CheckedChanged(object sender, EventArgs e)
		{
			if (!rbInsertAfter.Checked)
				return;

			swcFindIndex.Enabled = true;
			swcFindIndex.SelectedControl = ccFind;
			lblAction.Text = Lrs("erInsertPositionLabel", "#Insert after:");
			ToolTip1.SetToolTip(txtAction, Lrs("erInsertSuffixToolTip", "#Insert after"));
			swcWhatLength.Enabled = true;
			swcWhatLength.SelectedControl = ccWhat;
			lblWhat.Text = Lrs("erInsertLabel", "#Insert after:");
			ToolTip2.SetToolTip(txtWhat, Lrs("erInsertSuffixToolTip", "#Insert after"));
			btnCommit.Text = Lrs("erInsertButton", "#Insert");
			btnCommit.Tooltip = Lrs("erInsertButtonToolTip", "#Insert");
			currOp = OpClasses[3];
			btnCommit.Enabled = IsValidOpArea();
		}

		private void rbInsertBefore_CheckedChanged(object sender, EventArgs e)
		{
			if (!rbInsertBefore.Checked)
				return;

			swcFindIndex.Enabled = true;
			swcFindIndex.SelectedControl = ccFind;
			lblAction.Text = Lrs("erInsertPositionLabel", "#Insert before:");
			ToolTip1.SetToolTip(txtAction, Lrs("erInsertPrefixToolTip", "#Insert before"));
			swcWhatLength.Enabled = true;
			swcWhatLength.SelectedControl = ccWhat;
			lblWhat.Text = Lrs("erInsertLabel", "#Insert before:");
			ToolTip2.SetToolTip(txtWhat, Lrs("erInsertPrefixToolTip", "#Insert before"));
			btnCommit.Text = Lrs("erInsertButton", "#Insert");
			btnCommit.Tooltip = Lrs("erInsertButtonToolTip", "#Insert");
			currOp = OpClasses[4];
			btnCommit.Enabled = IsValidOpArea();
		}

		/// <summary>
		/// This switches the left panel to the numeric position (ccIndex) instead of search text.
		/// Positions are 1-based, see GetIndex.
		/// </summary>
		private void rbInsertAt_CheckedChanged(object sender, EventArgs e)
		{
			if (!rbInsertAt.Checked)
				return;

			swcFindIndex.Enabled = true;
			swcFindIndex.SelectedControl = ccIndex;
			lblIndex.Text = Lrs("erInsertPositionLabel", "#Insert at:");
			ToolTip1.SetToolTip(nudIndex, Lrs("erInsertPositionToolTip", "#Insert at"));
			swcWhatLength.Enabled = true;
			swcWhatLength.SelectedControl = ccWhat;
			lblWhat.Text = Lrs("erInsertLabel", "#Insert at:");
			ToolTip2.SetToolTip(txtWhat, Lrs("erInsertAtToolTip", "#Insert at"));
			btnCommit.Text = Lrs("erInsertButton", "#Insert");
			btnCommit.Tooltip = Lrs("erInsertButtonToolTip", "#Insert");
			currOp = OpClasses[5];
			btnCommit.Enabled = IsValidOpArea();
		}

		/// <summary>
		/// Delete is the only operation that shows ccLength, where a signed count is entered (see
		/// OpDelete).
		/// </summary>
		private void rbDelete_CheckedChanged(object sender, EventArgs e)
		{
			if (!rbDelete.Checked)
				return;

			swcFindIndex.Enabled = true;
			swcFindIndex.SelectedControl = ccIndex;
			lblIndex.Text = Lrs("erDeleteLabel", "#Delete:");
			ToolTip1.SetToolTip(nudIndex, Lrs("erDeleteToolTip", "#Delete"));
			swcWhatLength.Enabled = true;
			swcWhatLength.SelectedControl = ccLength;
			lblLength.Text = Lrs("erDeleteLabel", "#Delete:");
			ToolTip2.SetToolTip(nudLength, Lrs("erDeleteToolTip", "#Delete"));
			btnCommit.Text = Lrs("erDeleteButton", "#Delete");
			btnCommit.Tooltip = Lrs("erDeleteButtonToolTip", "#Delete");
			currOp = OpClasses[6];
			btnCommit.Enabled = IsValidOpArea();
		}

		/// <summary>
		/// The position panel is shown but disabled, because the prefix and suffix operations
		/// always insert at a fixed end.
		/// </summary>
		private void rbInsertPrefix_Click(object sender, EventArgs e)
		{
			if (!rbInsertPrefix.Checked)
				return;

			swcFindIndex.Enabled = false;
			swcFindIndex.SelectedControl = ccIndex;
			lblIndex.Text = Lrs("erInsertPositionLabel", "#Insert at:");
			ToolTip1.SetToolTip(nudIndex, Lrs("erInsertAtToolTip", "#Insert at"));
			swcWhatLength.Enabled = true;
			swcWhatLength.SelectedControl = ccWhat;
			lblWhat.Text = Lrs("erInsertLabel", "#Insert before:");
			ToolTip2.SetToolTip(txtWhat, Lrs("erInsertPrefixToolTip", "#Insert before"));
			btnCommit.Text = Lrs("erInsertButton", "#Insert");
			btnCommit.Tooltip = Lrs("erInsertButtonToolTip", "#Insert");
			currOp = OpClasses[7];
			btnCommit.Enabled = IsValidOpArea();
		}

		private void rbInsertSuffix_Click(object sender, EventArgs e)
		{
			if (!rbInsertSuffix.Checked)
				return;

			swcFindIndex.Enabled = false;
			swcFindIndex.SelectedControl = ccIndex;
			lblIndex.Text = Lrs("erInsertPositionLabel", "#Insert at:");
			ToolTip1.SetToolTip(nudIndex, Lrs("erInsertAtToolTip", "#Insert at"));
			swcWhatLength.Enabled = true;
			swcWhatLength.SelectedControl = ccWhat;
			lblWhat.Text = Lrs("erInsertLabel", "#Insert before:");
			ToolTip2.SetToolTip(txtWhat, Lrs("erInsertSuffixToolTip", "#Insert before"));
			btnCommit.Text = Lrs("erInsertButton", "#Insert");
			btnCommit.Tooltip = Lrs("erInsertButtonToolTip", "#Insert");
			currOp = OpClasses[8];
			btnCommit.Enabled = IsValidOpArea();
		}

		/// <summary>
		/// The finally block restores the selected operation even if the sync throws, so the next
		/// Commit runs what the buttons show.
		/// </summary>
		private void btnSync_Click(object sender, EventArgs e)
		{
			IOpClass prevOp = currOp;
			currOp = mOpSync;
			try
			{
				RunCommand();
			}
			finally
			{
				currOp = prevOp;
			}
		}

		/// <summary>
		/// TargetGrid must already be set, since InitSelection dereferences it. rbFill.PerformClick
		/// makes Fill the starting operation through the usual button path.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			InitSelection();
			rbFill.PerformClick();
			setCaseSensitiveTooltip();
		}

		/// <summary>
		/// Returns the longest string among valid cells of the selection, skipping hidden or
		/// non-editable columns and hidden rows. For example, cells "ab" and "hello" give 5; an
		/// empty selection gives 0.
		/// </summary>
		protected int GetSelRangeMaxLen()
		{
			int maxLen = 0;
			CellRange sel = TargetGrid.Selection;

			for (int col = sel.c1; col <= sel.c2; col++)
			{
				Column column = TargetGrid.Cols[col];
				if (!column.Visible || !column.AllowEditing)
					continue;

				for (int row = sel.r1; row <= sel.r2; row++)
				{
					if (TargetGrid.IsCellValid(row, col) && TargetGrid.Rows[row].Visible)
						maxLen = Math.Max(maxLen, TargetGrid[row, col].ToString().Length);
				}
			}
			return maxLen;
		}

		protected bool IsValidOpArea()
		{
			if (currOp != null)
				return currOp.GetOperationArea().IsValid;
			return false;
		}

		/// <summary>
		/// Replaces the current selection with default(CellRange). This runs at load and after
		/// every sort, so row indexes selected before a sort are not reused.
		/// </summary>
		protected void InitSelection()
		{
			TargetGrid.Select(default(CellRange));
		}

		/// <summary>
		/// With a longest value of 5, positions run 1..6, where 6 means after the last character,
		/// and lengths run -5..5. Negative lengths delete backwards (see OpDelete).
		/// </summary>
		protected virtual void RefreshControls()
		{
			int maxLen = GetSelRangeMaxLen();
			nudIndex.MaxValue = maxLen + 1;
			nudLength.MaxValue = maxLen;
			nudLength.MinValue = -maxLen;
			btnCommit.Enabled = IsValidOpArea();
			btnSync.Enabled = mOpSync.GetOperationArea().IsValid;
		}

		protected void RunCommand()
		{
			if (TargetGrid == null || currOp == null)
				return;

			// Init runs before GetOperationArea because some operations rebuild their state there,
			// such as the find results or the per-document text values.
			currOp.Init();
			CellRange area = currOp.GetOperationArea();

			// A modifying operation over the sorted column drops the sort before any row is read,
			// so row indexes stay stable during the loop.
			if (currOp.IsModifying)
			{
				for (int col = area.c1; col <= area.c2; col++)
				{
					if (TargetGrid.SortedColName == TargetGrid.Cols[col].Name)
					{
						var sel = TargetGrid.Selection;
						TargetGrid.Unsort();
						TargetGrid.Select(sel);
						break;
					}
				}
			}

			// Hidden columns and rows are always skipped. Non-editable ones are skipped only for
			// modifying operations, so a find also searches read-only cells.
			for (int col = area.c1; col <= area.c2; col++)
			{
				Column column = TargetGrid.Cols[col];
				if (!column.Visible || (!column.AllowEditing && currOp.IsModifying))
					continue;

				for (int row = area.r1; row <= area.r2; row++)
				{
					Row gridRow = TargetGrid.Rows[row];
					if (!gridRow.Visible || (!gridRow.AllowEditing && currOp.IsModifying))
						continue;

					// The cell value is passed by ref and always stored back. For a find it comes
					// back unchanged.
					object value = TargetGrid[row, col];
					currOp.ProcessOperation(ref value, row, col);
					TargetGrid[row, col] = value;
				}
			}
			currOp.Finish();
		}

		private void btnCommit_Click(object sender, EventArgs e)
		{
			RunCommand();
		}

		private void mTargetGrid_AfterSort(object sender, SortColEventArgs e)
		{
			InitSelection();
		}

		private void mTargetGrid_SelChange(object sender, EventArgs e)
		{
			RefreshControls();
		}

		/// <summary>
		/// With End checked the number is disabled, because GetIndex then uses the string length
		/// instead. The designer checks rbIndexPos by default.
		/// </summary>
		private void rbIndexEnd_CheckedChanged(object sender, EventArgs e)
		{
			nudIndex.Enabled = !rbIndexEnd.Checked;
		}

		/// <summary>
		/// Enter moves focus to the next control in tab order. If that lands on btnCommit, it is
		/// clicked, so Enter in any field commits. Handled stops the key from reaching the field.
		/// </summary>
		private void tx_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar != (char)Keys.Return)
				return;

			SelectNextControl((Control)sender, true, true, true, true);
			if (btnCommit.ContainsFocus)
				btnCommit.PerformClick();
			e.Handled = true;
		}

		/// <summary>
		/// The image indexes match the SetKeyName order: 0 is the case-sensitive icon and 1 the
		/// case-insensitive one.
		/// </summary>
		private void setCaseSensitiveTooltip()
		{
			if (_comparType == StringComparison.CurrentCulture)
			{
				chkCase.Tooltip = Lrs("erchkCaseCSensitiveToolTip", "#erchkCaseCSensitiveToolTip");
				chkCase.Image = imlCS.Images[0];
				return;
			}
			chkCase.Tooltip = Lrs("erchkCaseCInsensitiveToolTip", "#erchkCaseCInsensitiveToolTip");
			chkCase.Image = imlCS.Images[1];
		}

		/// <summary>
		/// A two-state toggle: CurrentCulture becomes IgnoreCase and any other value becomes
		/// CurrentCulture. From the default, the first click makes searches case-sensitive.
		/// </summary>
		private void chkCase_Click(object sender, EventArgs e)
		{
			_comparType = _comparType != StringComparison.CurrentCulture
				? StringComparison.CurrentCulture
				: StringComparison.CurrentCultureIgnoreCase;
			setCaseSensitiveTooltip();
		}

		/// <summary>
		/// RunCommand calls Init once, then GetOperationArea, then ProcessOperation per cell, then
		/// Finish. IsModifying decides whether the sort is dropped and read-only cells are skipped.
		/// </summary>
		public interface IOpClass
		{
			void Init();
			CellRange GetOperationArea();
			void ProcessOperation(ref object value, int gridRow, int gridCol);
			void Finish();
			bool IsModifying { get; }
		}

		public abstract class OpClass : IOpClass
		{
			protected EditReportControl erc;
			#region Methods
			public OpClass(EditReportControl erc)
			{
				this.erc = erc;
			}

			public virtual void Init()
			{
			}
			/// <summary>
			/// By default an operation covers only the grid's current selection.
			/// </summary>
			public virtual CellRange GetOperationArea()
			{
				return erc.TargetGrid.Selection;
			}

			// Abstract
			public abstract void ProcessOperation(ref Object value, int gridRow, int gridCol);
			public abstract bool IsModifying { get; }

			public virtual void Finish()
			{
			}
			#endregion
		}

		public abstract class OpEditClass : OpClass
		{
			public OpEditClass(EditReportControl erc) : base(erc)
			{
			}

			/// <summary>
			/// Every edit subclass calls this first. If the cell's column is the sorted one, the
			/// sort is dropped and the selection restored before the value changes.
			/// </summary>
			public override void ProcessOperation(ref object value, int gridRow, int gridCol)
			{
				if (erc.TargetGrid.SortedColName == erc.TargetGrid.Cols[gridCol].Name)
				{
					var sel = erc.TargetGrid.Selection;
					erc.TargetGrid.Unsort();
					erc.TargetGrid.Select(sel);
				}
			}

			public override bool IsModifying
			{
				get { return true; }
			}
		}

		public abstract class OpIndexClass : OpEditClass
		{
			public OpIndexClass(EditReportControl erc) : base(erc)
			{
			}

			/// <summary>
			/// Converts the 1-based position to a 0-based index clamped to the length. For "hello",
			/// position 3 gives 2, position 9 gives 5, and End gives 5.
			/// </summary>
			protected int GetIndex(string sVal)
			{
				int index = 0;

				if (erc.rbIndexPos.Checked)
				{
					index = decimal.ToInt32(erc.nudIndex.Value) - 1;
					if (index > sVal.Length)
						index = sVal.Length;
				}
				else
					index = sVal.Length;
				return index;
			}
		}

		public class OpFind : OpClass
		{
			protected Dictionary<ReportGrid.CellID, ReportGrid.CellID> mCellArray = new Dictionary<ReportGrid.CellID, ReportGrid.CellID>();

			public OpFind(EditReportControl erc)
				: base(erc)
			{
			}

			public override void Init()
			{
				base.Init();
				mCellArray.Clear();
			}

			/// <summary>
			/// Covers every non-fixed cell of the grid, whatever is selected.
			/// </summary>
			public override CellRange GetOperationArea()
			{
				var g = erc.TargetGrid;
				return erc.TargetGrid.GetCellRange(g.Rows.Fixed, g.Cols.Fixed, g.Rows.Count - 1, g.Cols.Count - 1);
			}

			public override void ProcessOperation(ref object value, int gridRow, int gridCol)
			{
				string find = erc.txtAction.Text;

				// An empty search text records nothing. A match is any substring found under the
				// current case setting.
				if (!string.IsNullOrEmpty(find) && value.ToString().IndexOf(find, erc.ComparisonType) >= 0)
				{
					var g = erc.TargetGrid;
					// Cells are identified by the row's ID column value and the column name, not
					// by grid position, so the entries survive re-sorting.
					ReportGrid.CellID cl = new ReportGrid.CellID(Convert.ToInt32(g[gridRow, g.IDColumnName]), g.Cols[gridCol].Name);
					mCellArray.Add(cl, cl);
				}
			}
			public override bool IsModifying
			{
				get { return false; }
			}
			public override void Finish()
			{
				base.Finish();
				// Repaints the grid once the result dictionary has been rebuilt.
				erc.TargetGrid.Refresh();
			}
			
			public IDictionary<ReportGrid.CellID, ReportGrid.CellID> CellArray
			{
				get { return mCellArray; }
			}
		}

		public class OpFill : OpEditClass
		{
			public OpFill(EditReportControl erc) : base(erc)
			{
			}

			/// <summary>
			/// Overwrites the whole value with txtWhat, whatever it held.
			/// </summary>
			public override void ProcessOperation(ref object value, int gridRow, int gridCol)
			{
				base.ProcessOperation(ref value, gridRow, gridCol);
				value = erc.txtWhat.Text;
			}
		}

		public class OpReplace : OpEditClass
		{
			public OpReplace(EditReportControl erc)
				: base(erc)
			{
			}

			public override void ProcessOperation(ref object value, int gridRow, int gridCol)
			{
				base.ProcessOperation(ref value, gridRow, gridCol);
				string val = value.ToString();
				// With empty search text only empty cells are filled. With find "" and replacement
				// "x", "" becomes "x" while "ab" stays unchanged.
				if (erc.txtAction.Text == string.Empty)
				{
					if (val == string.Empty)
						value = erc.txtWhat.Text;
				}
				else
					value = AlleVia.SMAP.Base.Utils.ReplaceString(val, erc.txtAction.Text, erc.txtWhat.Text, erc.ComparisonType);
			}
		}

		public class OpInsertAfter : OpEditClass
		{
			public OpInsertAfter(EditReportControl erc) : base(erc)
			{
			}

			public override void ProcessOperation(ref object value, int gridRow, int gridCol)
			{
				base.ProcessOperation(ref value, gridRow, gridCol);
				string val = value.ToString();
				// Only the first occurrence is used: "abcab" with find "b" and text "X" gives
				// index 1, insert at 2, so "abXcab". An empty search text gives index 0, which
				// acts as a prefix.
				int index = val.IndexOf(erc.txtAction.Text);

				if (index >= 0)
				{
					value = val.Insert(index + erc.txtAction.TextLength, erc.txtWhat.Text);
				}
			}
		}

		public class OpInsertBefore : OpEditClass
		{
			public OpInsertBefore(EditReportControl erc) : base(erc)
			{
			}

			public override void ProcessOperation(ref object value, int gridRow, int gridCol)
			{
				base.ProcessOperation(ref value, gridRow, gridCol);
				string val = value.ToString();
				// Inserts at the match start: "abcab" with find "b" and text "X" gives "aXbcab".
				int index = val.IndexOf(erc.txtAction.Text);

				if (index >= 0)
				{
					value = val.Insert(index, erc.txtWhat.Text);
				}
			}
		}

		public class OpInsertAt : OpIndexClass
		{
			public OpInsertAt(EditReportControl erc)
				: base(erc)
			{
			}

			/// <summary>
			/// "hello" at position 3 (index 2) with text "X" gives "heXllo". At End the text is
			/// appended.
			/// </summary>
			public override void ProcessOperation(ref object value, int gridRow, int gridCol)
			{
				base.ProcessOperation(ref value, gridRow, gridCol);
				string val = value.ToString();
				int index = GetIndex(val);

				value = val.Insert(index, erc.txtWhat.Text);
			}
		}

		public class OpDelete : OpIndexClass
		{
			public OpDelete(EditReportControl erc)
				: base(erc)
			{
			}

			public override void ProcessOperation(ref object value, int gridRow, int gridCol)
			{
				base.ProcessOperation(ref value, gridRow, gridCol);
                string val = value.ToString();
                int index = GetIndex(val);
                int length = decimal.ToInt32(erc.nudLength.Value);

                // "hello", position 3 (index 2): length 2 removes "ll" giving "heo". Length 9 is
                // cut to 3 giving "he". Length -4 is cut to -2, index becomes 0, and "he" is
                // removed giving "llo".
                if (index + length > val.Length)
                  length = Math.Max(val.Length - index, 0);
                if (index + length < 0)
                  length = -index;
                if (length < 0)
                  index += length;
				
                value = val.Remove(index, Math.Abs(length));
			}
		}
		
		public class OpInsertPrefix : OpEditClass
		{
			public OpInsertPrefix(EditReportControl erc) : base(erc)
			{
			}

			public override void ProcessOperation(ref object value, int gridRow, int gridCol)
			{
				base.ProcessOperation(ref value, gridRow, gridCol);
				// Applied to every processed cell of the selection; empty cells become just the
				// prefix.
				value = erc.txtWhat.Text + value.ToString();
			}
		}

		public class OpInsertSuffix : OpEditClass
		{
			public OpInsertSuffix(EditReportControl erc)
				: base(erc)
			{
			}

			public override void ProcessOperation(ref object value, int gridRow, int gridCol)
			{
				base.ProcessOperation(ref value, gridRow, gridCol);
				value = value.ToString() + erc.txtWhat.Text;
			}
		}
		
	/// <summary>
	/// Writes each document's stored text property values into matching custom-property columns
	/// across the whole grid, ignoring the selection.
	/// </summary>
	public class OpFillChars2Custom : OpEditClass
	{
		/// <summary>
		/// Maps a document ID to that document's TEXT-class property values by name. Names are
		/// compared case-insensitively, because each inner dictionary uses an
		/// InvariantCultureIgnoreCase comparer.
		/// </summary>
		protected Dictionary<int, Dictionary<string, string>> mDocChars = new Dictionary<int, Dictionary<string, string>>();
		
		public OpFillChars2Custom(EditReportControl erc) : base(erc)
		{
		}
		
		public override CellRange GetOperationArea()
		{
			var g = erc.TargetGrid;
			return erc.TargetGrid.GetCellRange(g.Rows.Fixed, g.Cols.Fixed, g.Rows.Count - 1, g.Cols.Count - 1);
		}
		
		/// <summary>
		/// Init adds to mDocChars without clearing it and relies on Finish having emptied it. A
		/// repeated document ID would make Add throw.
		/// </summary>
		public override void Init()
		{
			base.Init();

			// Load characteristics
			foreach (DictionaryEntry de in (IEnumerable)erc.TargetGrid.DataSource_NEW.DataSource)
			{
				I_Document doc = (I_Document)de.Value;
				// Only documents with a non-negative category are loaded. Cells of other rows are
				// left unchanged by ProcessOperation.
				if (doc.ID_Cat >= 0)
				{
					mDocChars.Add( doc.ID, new Dictionary<string, string>(StringComparer.InvariantCultureIgnoreCase) );
					foreach (PropValTwin pvt in doc.Properties)
						if (pvt.SmapTyp == Common.Streams.PROP_CLASS.TEXT)
							mDocChars[doc.ID].Add(pvt.Name, pvt.strVal);
				}
			}
		}
		
		public override void ProcessOperation(ref object value, int gridRow, int gridCol)
		{
			// Columns whose name yields no positive property ID are skipped.
			int propId = global::AlleVia.SMAP.Controls.BasePropView.GetPropID( erc.TargetGrid.Cols[gridCol].Name );
			if (propId <= 0) return;
			
			var prop = AlleVia.SMAP.Document.DBCache.Properties[propId];
			// Only properties whose SmapType lies between STANDARD and CUSTOM in enum order are
			// written.
			if (prop.SmapType < Common.Streams.PROP_CLASS.STANDARD || prop.SmapType > Common.Streams.PROP_CLASS.CUSTOM) return;
			
			int docId = Convert.ToInt32( erc.TargetGrid[gridRow, erc.TargetGrid.IDColumnName] );
			// A cell is changed only when its row's document has a text value under the same
			// property name.
			if (!mDocChars.ContainsKey(docId) || !mDocChars[docId].ContainsKey(prop.Name)) return;
			
			// The base call sits after every early return. RunCommand has already dropped the
			// sort before the loop.
			base.ProcessOperation(ref value, gridRow, gridCol);
			value = mDocChars[docId][prop.Name];
		}
		
		public override void Finish()
		{
			// Emptying the map here is what lets the next Init add the same document IDs again.
			mDocChars.Clear();
			base.Finish();
		}
	}

		/// <summary>
		/// Values equal the indexes of the matching entries in OpClasses.
		/// </summary>
		public enum OperationEnum
		{
			FIND = 0,
			FILL = 1,
			RELPACE = 2,
			INSERT_AFTER = 3,
			INSERT_BEFORE = 4,
			INSERT_AT = 5,
			DELETE = 6,
			INSERT_PREFIX = 7,
			INSERT_SUFFIX = 8,
		}

		protected enum StateCommitEnum
		{
			FIND = 0,
			FILL = 1,
			REPLACE = 2,
			INSERT = 3,
			DELETE = 4,
		}

		protected enum StateFindEnum
		{
			FIND = 0,
			REPLACE = 1,
			INSERT_AFTER = 2,
			INSERT_BEFORE = 3,
		}

		protected enum StateIndexEnum
		{
			INSERT_AT = 0,
			DELETE = 1,
		}

		protected enum StateLengthEnum
		{
			DELETE = 0,
		}

		protected enum StateWhatEnum
		{
			FILL = 0,
			RELPACE = 1,
			INSERT_AFTER = 2,
			INSERT_BEFORE = 3,
			INSERT_AT = 4,
			INSERT_PREFIX = 5,
			INSERT_SUFFIX = 6,
		}
    }
}
