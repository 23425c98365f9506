/*
 * Grid that edits values in one named column. Selecting or clicking a cell in that column calls
 * IsToEdit, which checks the column name and lets NeedEditInfo veto the edit. OnRowColChange then
 * raises NeedPropInfo to get the row's property key and drop-down list, applies a typed cell style
 * and opens the editor. ValidateValue parses the typed text through UnitMan, and OnAfterEdit turns
 * dates into long date strings and adds other values to a per-key history that HistoryFileName
 * loads and SaveHistory writes. Up, Down, Return and Tab on the first or last row raise LeaveOnTop
 * or LeaveOnBottom; a handler that cancels makes the grid drop that key and skip the next edit
 * start.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using C1.Win.C1FlexGrid;
using Microsoft.VisualBasic;

namespace AlleVia.SMAP.Controls {
    public class EditPropertyGrid : BaseGrid {
        public delegate void NeedEditInfoEventHandler (object sender, RowColEventArgs e);

        public delegate void NeedPropInfoEventHandler (object sender, PropInfoEventArgs e);

        private const MessageBoxOptions TopMostMessageBox = (MessageBoxOptions)0x40000;

        private readonly IContainer components;
        /// <summary>
        /// Set only by OnRowColChange, so CanHistory, ValidateValue and OnAfterEdit read the key of
        /// the row most recently selected for editing.
        /// </summary>
        protected PropertyKey pk;
        /// <summary>
        /// Set by OnKeyDown and consumed by OnBeforeEdit, so it blocks at most one edit start after
        /// a handled leave key.
        /// </summary>
        protected bool lastKeyLeft = false;
        protected PropertyHistory phHistory = new PropertyHistory();
        protected string mValCol = "";
        private DateTimeConverter dtc = new DateTimeConverter();
        protected bool mAutoSizeAfterEdit = true;
        protected string histFolder = FileServer.GetTempDirectory();
        protected string histPath = FileServer.GetTempDirectory();
        protected string histFName = "";

        public EditPropertyGrid () {
            InitializeComponent();
            // These styles must be added after InitializeComponent, because that method replaces
            // Styles with a new collection and would discard anything added earlier. For each of
            // the four types, a plain style named after the type and an "Alternate" one based on
            // Styles.Alternate are registered, which gives the names that OnRowColChange looks up.
            var aa = Styles.Add(VAR_TYPE.VT_BSTR.ToString());
            aa.DataType = General.GetDataType(VAR_TYPE.VT_BSTR);
            var ceAa = Styles.Add($"Alternate{VAR_TYPE.VT_BSTR.ToString()}", Styles.Alternate);
            ceAa.DataType = General.GetDataType(VAR_TYPE.VT_BSTR);

            var cea = Styles.Add(VAR_TYPE.VT_DATE.ToString());
            cea.DataType = General.GetDataType(VAR_TYPE.VT_DATE);
            cea.Format = "D";
            var ceaAa = Styles.Add($"Alternate{VAR_TYPE.VT_DATE.ToString()}", Styles.Alternate);
            ceaAa.DataType = General.GetDataType(VAR_TYPE.VT_DATE);
            ceaAa.Format = "D";

            var aaa = Styles.Add(VAR_TYPE.VT_R4.ToString());
            aaa.DataType = General.GetDataType(VAR_TYPE.VT_R4);
            var ceaaAa = Styles.Add($"Alternate{VAR_TYPE.VT_R4.ToString()}", Styles.Alternate);
            ceaaAa.DataType = General.GetDataType(VAR_TYPE.VT_R4);

            var aaaa = Styles.Add(VAR_TYPE.VT_I4.ToString());
            aaaa.DataType = General.GetDataType(VAR_TYPE.VT_I4);
            var ceaaaAa = Styles.Add($"Alternate{VAR_TYPE.VT_I4.ToString()}", Styles.Alternate);
            ceaaaAa.DataType = General.GetDataType(VAR_TYPE.VT_I4);
        }

        [DebuggerStepThrough]
        private void InitializeComponent () {
            ((ISupportInitialize)this).BeginInit();

            this.AllowDragging = AllowDraggingEnum.None;
            this.AllowSorting = AllowSortingEnum.None;
            this.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.ExtendLastCol = true;
            this.KeyActionTab = KeyActionEnum.MoveDown;
            this.Rows.Count = 1;
            this.ShowSort = false;
            // Style definitions are joined with tab characters, one definition per named style.
            this.Styles = new CellStyleCollection("Normal{Border:Flat,1,Control,Vertical;}" + Strings.ChrW(9).ToString()
                        + "Alternate{BackColor:GhostWhite;}" + Strings.ChrW(9).ToString()
                        + "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}" + Strings.ChrW(9).ToString()
                        + "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" + Strings.ChrW(9).ToString()
                        + "Search{BackColor:Highlight;ForeColor:HighlightText;}" + Strings.ChrW(9).ToString()
                        + "Frozen{BackColor:Beige;}" + Strings.ChrW(9).ToString()
                        + "EmptyArea{BackColor:WhiteSmoke;Border:Flat,1,Control,Both;}" + Strings.ChrW(9).ToString()
                        + "GrandTotal{BackColor:Black;ForeColor:White;}" + Strings.ChrW(9).ToString()
                        + "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" + Strings.ChrW(9).ToString()
                        + "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" + Strings.ChrW(9).ToString()
                        + "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" + Strings.ChrW(9).ToString()
                        + "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" + Strings.ChrW(9).ToString()
                        + "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" + Strings.ChrW(9).ToString()
                        + "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" + Strings.ChrW(9).ToString());
            ((ISupportInitialize)this).EndInit();
        }
        [DefaultValue("")]
        public string ValueColumn {
            get => mValCol;
            set {
                // Null is stored as "", so IsSet and the name comparison in IsToEdit never see a
                // null column name.
                if (value == null) {
                    mValCol = "";
                }
                else {
                    mValCol = value;
                }
            }
        }
        [DefaultValue(true)]
        public bool AutoSizeAfterEdit {
            get => mAutoSizeAfterEdit;
            set => mAutoSizeAfterEdit = value;
        }
        [DefaultValue("")]
        public string HistoryFileName {
            get => histFName;
            set {
                if (value == null) {
                    histFName = "";
                }
                else {
                    histFName = value;
                }
                // The path is the temp directory plus the given name. In-memory history is cleared
                // before loading, so switching files never merges two histories, and a failed read
                // is swallowed.
                histPath = FileServer.BuildPath(histFolder, value);
                phHistory.Clear();
                if (FileServer.FileExists(histPath)) {
                    try {
                        FileServer.ReadXML(phHistory, histPath, XmlReadMode.IgnoreSchema);
                    }
                    catch (Exception) { }
                }
            }
        }
        public void SaveHistory () {
            // Without a file name there is nothing to write. Write errors are swallowed, and the
            // owner must call this itself because no shown member saves automatically.
            if (string.IsNullOrEmpty(histFName)) {
                return;
            }
            try {
                FileServer.WriteXML(phHistory, histPath, XmlWriteMode.IgnoreSchema);
            }
            catch (Exception) { }
        }
        protected bool CanHistory () {
            // Date-valued properties never take part in history, so the date conversion and the
            // history update in OnAfterEdit never both apply to one edit.
            return (!string.IsNullOrEmpty(histFName) & UnitMan.UnitClassVarType(pk.UnitClass) != VAR_TYPE.VT_DATE);
        }
        protected void GetHistory () {
            var fs = phHistory.GetItems(pk);
            if (fs == null) {
                ComboList = "";
                return;
            }
            // Replaces any list supplied by NeedPropInfo. For example, items "5 m" and "10 m" give
            // "|5 m|10 m", and a null result clears the list.
            ComboList = ("|" + Strings.Join(fs, "|"));
        }
        public event NeedPropInfoEventHandler NeedPropInfo;
        public event NeedEditInfoEventHandler NeedEditInfo;
        public event CancelEventHandler LeaveOnTop;
        public event CancelEventHandler LeaveOnBottom;

        /// <summary>
        /// NeedPropInfo handlers fill this object in. The key starts as uccNone/NONE, and setting
        /// NotInSource makes the grid drop the selection instead of editing.
        /// </summary>
        public class PropInfoEventArgs : EventArgs {
            protected int mRow;
            protected PropertyKey mKey = new PropertyKey();
            protected string mComboList;
            protected bool mNotInSource;

            public PropInfoEventArgs (int row) {
                this.mRow = row;
                mKey.UnitClass = UNIT_CLASS.uccNone;
                mKey.Unit = UNIT.NONE;
            }

            public int Row => mRow;

            public PropertyKey PropertyKey {
                get => mKey;
                set => mKey = value;
            }

            public string ComboList {
                get => mComboList;
                set => mComboList = value;
            }

            public bool NotInSource {
                get => mNotInSource;
                set => mNotInSource = value;
            }
        }

        protected bool IsSet () {
            return Cols.Contains(mValCol);
        }

        protected bool IsToEdit (int col, int row) {
            // Requires the column to be a scrolling one whose name matches ValueColumn without
            // regard to case ("value" matches "Value") and the row to be below the fixed rows.
            // With no NeedEditInfo subscriber, the edit is allowed.
            if (IsSet() && col >= Cols.Fixed && string.Compare(Cols[col].Name, mValCol, true) == 0 && row >= Rows.Fixed) {
                var e = new RowColEventArgs(row, col);
                NeedEditInfo?.Invoke(this, e);
                return (!e.Cancel);
            }
            else {
                return false;
            }
        }

        protected override void OnRowColChange (EventArgs e) {
            base.OnRowColChange(e);
            if (!IsToEdit(Col, Row))
                return;
            var pi = new PropInfoEventArgs(Row);
            NeedPropInfo?.Invoke(this, pi);
            if (pi.NotInSource) {
                // Row -1 clears the selection; the resulting RowColChange fails the row test in
                // IsToEdit, so it does not loop back here.
                Row = -1;
                return;
            }
            pk = pi.PropertyKey;
            // Even rows use the plain style and odd rows use the alternate one. For example, row 3
            // with a date property looks up "AlternateVT_DATE".
            var stl = Convert.ToString(Row % 2 == 0 ? "" : "Alternate");

            var v = UnitMan.UnitClassVarType(pk.UnitClass);
            this.SetCellStyle(Row, Col, Styles[stl + v.ToString()]);
            ComboList = pi.ComboList;
            // History is applied after pi.ComboList, so when CanHistory holds, the history list
            // replaces the handler's list.
            if (CanHistory()) {
                GetHistory();
            }
            StartEditing();
        }

        protected override void OnBeforeEdit (RowColEventArgs e) {
            // Cancels the edit that would follow a leave key the handler consumed, then resets the
            // flag so later edits proceed.
            e.Cancel = lastKeyLeft;
            lastKeyLeft = false;
            base.OnBeforeEdit(e);
        }

        protected override void OnAfterEdit (RowColEventArgs e) {
            if (!IsToEdit(e.Col, e.Row)) {
                base.OnAfterEdit(e);
                return;
            }
            // Dates are parsed with DateTimeConverter and written back as a long date string. The
            // same text x is what gets stored in history.
            string x = Convert.ToString(this[e.Row, e.Col]);
            if (!string.IsNullOrEmpty(x) && UnitMan.UnitClassVarType(pk.UnitClass) == VAR_TYPE.VT_DATE) {
                x = Convert.ToDateTime(dtc.ConvertFromString(x)).ToLongDateString();
                this[e.Row, e.Col] = x;
            }
            if (CanHistory()) {
                phHistory.UpdateItems(pk, x);
                GetHistory();
            }
            base.OnAfterEdit(e);
            // AutoSizeCol runs after the base handler, so the width reflects the committed value.
            if (mAutoSizeAfterEdit) {
                AutoSizeCol(e.Col);
            }
        }

        protected override void OnValidateEdit (ValidateEditEventArgs e) {
            if (!IsToEdit(e.Col, e.Row)) {
                base.OnValidateEdit(e);
                return;
            }
            // Checks the editor's raw text rather than the cell, because the new value has not
            // been stored yet.
            e.Cancel = (!ValidateValue(Editor.Text));
            base.OnValidateEdit(e);
        }

        protected override void OnKeyDown (KeyEventArgs e) {
            lastKeyLeft = HandleLeaveKey(e.KeyCode, e.Shift);
            // When a leave handler cancels, the key is marked handled, so the grid does not also
            // move the cursor.
            e.Handled = lastKeyLeft;
            base.OnKeyDown(e);
        }

        protected override void OnClick (EventArgs e) {
            base.OnClick(e);
            // Starts the editor on a click in the value column, including a click on the cell that
            // is already current.
            if (IsToEdit(MouseCol, MouseRow)) {
                StartEditing();
            }
        }

        protected virtual bool ValidateValue (string value) {
            VAL_FORMAT nopt = VAL_FORMAT.VF_DECIMAL;
            var col = Cols[ValueColumn].Index;
            try {
                // Empty text is always accepted. The parse result and nopt are not used, since
                // only the parse succeeding or throwing matters.
                if (!string.IsNullOrEmpty(value))
                    UnitMan.ValueFromStringAndUnit(value, pk.UnitClass, pk.Unit, ref nopt);
                return true;
            }
            catch (Exception ex) {
                // The exception message is shown to the user and the value is rejected, which
                // cancels the edit in OnValidateEdit.
                MsgBox.Create().Show(ex.Message, Branding.AppName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk,
                    MessageBoxDefaultButton.Button1, TopMostMessageBox, null, HelpNavigator.Index, true, null);
                return false;
            }
        }
        protected virtual bool HandleLeaveKey (Keys key, bool shift) {
            var ce = new CancelEventArgs(false);
            // Up and Shift+Tab go to the top check; Down, Return and plain Tab go to the bottom
            // check. Any other key returns false.
            switch (key) {
                case Keys.Up:
                    OnLeaveOnTop(ce);
                    break;
                case Keys.Return:
                case Keys.Down:
                    OnLeaveOnBottom(ce);
                    break;
                case Keys.Tab:
                    if (shift) {
                        OnLeaveOnTop(ce);
                    }
                    else {
                        OnLeaveOnBottom(ce);
                    }
                    break;
            }
            return ce.Cancel;
        }
        protected virtual void OnLeaveOnTop (CancelEventArgs e) {
            // Fires only on the first data row, just below the fixed rows.
            if (Row == Rows.Fixed) {
                LeaveOnTop?.Invoke(this, e);
            }
        }
        protected virtual void OnLeaveOnBottom (CancelEventArgs e) {
            // Fires only on the last row, so Down on any other row moves normally.
            if (Row == Rows.Count - 1) {
                LeaveOnBottom?.Invoke(this, e);
            }
        }
    }
}
