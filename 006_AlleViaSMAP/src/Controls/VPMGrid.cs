/*
 * Presents a DataTable as characteristics and values in the VPM data set inherited from the base
 * grid. DataSource must be set before the base grid initializes, because ValidateSources rejects a
 * null table and every other member reads the table through GetSourceTable. InitCharacts turns
 * each column into one characteristic whose ID is the column index. It then fills that
 * characteristic with the distinct string values of the column, and attaches a number when the
 * column holds doubles. Row calls from the base grid map a row index straight onto the table's
 * Rows, and virtual helpers let subclasses redirect columns, units and visibility.
 */
using System;
using System.Data;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Controls {
    public class VPMGrid : BaseVPMGrid {
        private DataTable mDS;
        public const string MISSING_VAL = "-";

        public DataTable DataSource {
            get { return mDS; }
            set { mDS = value; }
        }
        /// <summary>
        /// Every member reads the table through this method, so a subclass that overrides it
        /// changes the source for all of them without touching DataSource.
        /// </summary>
        protected virtual DataTable GetSourceTable() {
            return mDS;
        }

        protected override bool ValidateSources() {
            return mDS != null;
        }

        protected override void InitCharacts() {
            foreach (DataColumn col in GetSourceTable().Columns) {
                AddCharact(col);
            }
        }
        protected void AddCharact(DataColumn charactCol) {
            int charactID = GetPropID(charactCol);
            // Columns whose ID falls outside the table's column range add neither a characteristic
            // nor values.
            if (!IsValidProp(charactID)) return;
            DataColumn strCol = GetStrCol(charactID);
            DataColumn num0Col = GetNum0Col(charactID);
            DataColumn num1Col = GetNum1Col(charactID);
            string unit = GetUnit(charactID);

            VPMSet.CharactRow charactRow = vpmsSet.Charact.AddCharactRow(charactID, charactCol.Caption,
                unit, string.Empty, false, true, string.Empty, GetVisibleFlag(charactID));

            // 添加值
            foreach (DataRow row in GetSourceTable().Rows) {
                string val;
                bool isStrValueOK = TryGetStrValue(row, strCol, out val); // 若未获取到行列对应的值
                // Values are unique per characteristic by their string form. For a double column
                // holding 1.5, null, 1.5, the first row adds "1.5" with num0 1.5, the null row
                // adds "-" with num0 0, and the third row is skipped.
                if (vpmsSet.Value.FindByIDCharactStrVal(charactID, val) != null) continue; // 若该值已经设置过
                // A number is read only when the cell had a value and a numeric column exists. A
                // missing cell or a non-double column leaves 0.
                double val0 = isStrValueOK && num0Col != null ? Convert.ToDouble(row[num0Col]) : default(double);
                double val1 = isStrValueOK && num1Col != null ? Convert.ToDouble(row[num1Col]) : default(double);
                vpmsSet.Value.AddValueRow(charactRow, val, val0, val1, charactRow, false);
            }
        }

        /// <summary>
        /// Sealed so that subclasses handle allowance per DataRow through the overload below. The
        /// index is used directly as a position in Rows.
        /// </summary>
        protected sealed override void OnSetAllowance(int iRow, bool allow) {
            OnSetAllowance(GetSourceTable().Rows[iRow], allow);
        }
        // 自定义的保存允差操作
        protected virtual void OnSetAllowance(DataRow row, bool allow) { }

        /// <summary>
        /// A null cell yields MISSING_VAL and false, so callers always get a displayable string.
        /// </summary>
        protected static bool TryGetStrValue(DataRow row, DataColumn col, out string value) {
            bool isValOK = !row.IsNull(col);
            value = isValOK ? Convert.ToString(row[col]) : MISSING_VAL;
            return isValOK;
        }
        protected override string GetStrValue(int iRow, int propID) {
            DataRow row = GetSourceTable().Rows[iRow];
            DataColumn col = GetStrCol(propID);
            string val;
            TryGetStrValue(row, col, out val);
            return val;
        }

        protected override int GetSourceRowCount() {
            return GetSourceTable().Rows.Count;
        }
        protected virtual DataColumn GetStrCol(int propID) {
            return GetPropCol(propID);
        }
        protected virtual DataColumn GetNum0Col(int propID) {
            DataColumn col = GetPropCol(propID);
            // Only double-typed columns supply a first number. Integer or decimal columns get
            // none.
            if (col.DataType == typeof(double)) return col;
            else return null;
        }
        protected virtual DataColumn GetNum1Col(int propID) {
            return null;
        }
        protected virtual string GetUnit(int propID) {
            return "";
        }
        /// <summary>
        /// This must stay the inverse of GetPropCol. IndexOf returns -1 for a foreign column, and
        /// IsValidProp then rejects that ID.
        /// </summary>
        protected virtual int GetPropID(DataColumn propCol) {
            return GetSourceTable().Columns.IndexOf(propCol);
        }
        protected virtual DataColumn GetPropCol(int propID) {
            return GetSourceTable().Columns[propID];
        }
        protected override bool IsValidProp(int propID) {
            return GeneralBase.IsInRange(propID, 0, GetSourceTable().Columns.Count - 1);
        }
        protected virtual int GetVisibleFlag(int propID) {
            return int.MaxValue;
        }
    }
}
