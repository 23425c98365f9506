/*
 * Builds a table with one row per project from a ProjDict source. Each row holds the project's ID,
 * status text, numeric status for the status and icon columns, and a name, plus columns for the
 * properties in Pfilter. Load rebuilds the schema on every call, then LoadCore walks the source
 * and BeforeNewRowAdded fills each row. Column setup, the enumerator and row filling are virtual,
 * so subclasses can change them.
 */
using System;
using System.ComponentModel;
using AlleVia.SMAP.Base;
using System.Collections;
using System.Data;
using System.Linq;

namespace AlleVia.SMAP.Document
{
    public class ProjGroupReport : BasePropReport
    {

        /// <summary>
        /// A copy of Pfilter taken during column setup. It decides which property values
        /// BeforeNewRowAdded writes into a row.
        /// </summary>
        protected AlleVia.SMAP.Base.IDSet innerPfilter;
        public const string COLUMN_ID_NAME = "id_proj";
        public const string COLUMN_STATUS_NAME = "Status";
        public const string COLUMN_STATUS_ICON_NAME = "StatusIcon";
        public const string COLUMN_PROJECT_NAME = "ProjName";

        public ProjGroupReport(IContainer Container) : this()
        {
            Container.Add(this);
        }
        /// <summary>
        /// ID of the property whose value names the project. The default of -1 normally finds no
        /// value, so the file name is used.
        /// </summary>
        protected int mProjectPropID = -1;
        public ProjGroupReport() : base()
        {

        }

        protected override void InitTable()
        {
            mDT = new DataTable("ProjGroupReport");
        }

        protected override bool IsDataSourceTypeSupported(object Ds)
        {
            return typeof(ProjDict).IsInstanceOfType(Ds);
        }

        [DefaultValue(-1), Browsable(false)]
        public int ProjectPropID
        {
            get { return mProjectPropID; }
            set { mProjectPropID = value; }
        }

        protected override void Load()
        {
            // With no source, the table keeps its previous schema and rows.
            if (DataSource == null)
            {
                return;
            }
            innerPfilter = new AlleVia.SMAP.Base.IDSet();
            // The column-name lookup is cleared together with the columns, so later checks for
            // numeric columns match only the new schema.
            htColsByName.Clear();

            mDT.BeginLoadData();
            mDT.Clear();
            mDT.Constraints.Clear();
            mDT.Columns.Clear();
            SetUpColumns();
            LoadCore();
            mDT.EndLoadData();
            // Leaves the loaded rows in the unchanged state.
            mDT.AcceptChanges();
        }

        protected virtual void SetUpColumns()
        {

            var col = AddCol(COLUMN_ID_NAME, typeof(int));
            col.Caption = "ID";
            col = AddCol(COLUMN_STATUS_NAME, typeof(string));
            col.Caption = LocalLRS.GetStr("paStatus");
            // Each status column gets a companion column, named by GetNum0ColName, that holds the
            // raw State number.
            AddCol(GetNum0ColName(COLUMN_STATUS_NAME), typeof(int));
            col = AddCol(COLUMN_STATUS_ICON_NAME, typeof(string));
            col.Caption = LocalLRS.GetStr("paStatus");
            AddCol(GetNum0ColName(COLUMN_STATUS_ICON_NAME), typeof(int));
            col = AddCol(COLUMN_PROJECT_NAME, typeof(string));
            col.Caption = LocalLRS.GetStr("paProjName");

            // The filter is copied before SetPropCols creates the property columns, and
            // BeforeNewRowAdded relies on the copy.
            innerPfilter.AddFrom(Pfilter);

            SetPropCols(Pfilter, DisplayUnits, new System.Collections.Generic.List<int>());
        }

        protected void LoadCore()
        {
            System.Collections.IEnumerator enumDoc = GetSourceEnumerator();

            // Reset makes a reused enumerator start from the first project.
            enumDoc.Reset();
            while (enumDoc.MoveNext())
            {
                AddRow(enumDoc);
            }
        }


        protected System.Data.DataRow AddRow(IEnumerator enumDoc)
        {
            DataRow R = mDT.NewRow();
            BeforeNewRowAdded(R, enumDoc);
            mDT.Rows.Add(R);
            return R;
        }

        protected virtual IEnumerator GetSourceEnumerator()
        {
            return ((ICollection)DataSource.Data).GetEnumerator();
        }

        protected virtual void BeforeNewRowAdded(DataRow R, IEnumerator enumDoc)
        {

            Project spr = (Project)enumDoc.Current;

            R[COLUMN_ID_NAME] = spr.Id_prj;
            // The status text is a resource looked up by "paState" plus the state number; for
            // example, State 2 reads "paState2".
            R[COLUMN_STATUS_NAME] = LocalLRS.GetStr("paState" + spr.State);
            R[GetNum0ColName(COLUMN_STATUS_NAME)] = spr.State;
            R[GetNum0ColName(COLUMN_STATUS_ICON_NAME)] = spr.State;
            // When the project has no value for ProjectPropID, its file name becomes the project
            // name.
            I_Value v = spr.ProjectPropVals.GetValue(mProjectPropID);
            if (v == null)
                R[COLUMN_PROJECT_NAME] = spr.Filename;
            else
                R[COLUMN_PROJECT_NAME] = v.StrVal;

            // Only properties in the filter copy are written. The numeric value is added only when
            // a numeric column was created for that property.
            foreach (PropValTwin pv in spr.ProjectPropVals)
                if (innerPfilter.Contains(pv.Id_prop))
                {
                    R[DataDisplayColumn(pv.Id_prop)] = pv.strValForm;
                    if(htColsByName.Contains(GetNum0ColName(pv.Id_prop)))
                        R[DataNum0Column(pv.Id_prop)] = pv.numVal[0];
                }
        }
    }
}
