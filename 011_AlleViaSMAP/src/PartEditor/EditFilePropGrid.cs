/*
 * A grid that shows and edits the file properties held in the FileProps table of an EditReport.
 * Report must be set before LoadData, which binds the table, gives each row a _nSort order and
 * calls SetGrid to hide internal columns and caption the rest. UpdateView styles each row by its
 * property class and resizes the columns. Names of STANDARD and CAD rows can't be edited, and
 * custom names are checked after each edit and again in Validate. AddCustom and DelCustom add or
 * remove rows and raise FilePropSelected with PROP_NONE, while moving to another row raises
 * ActRowChange and FilePropSelected.
 */
using C1.Win.C1FlexGrid;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;
using Microsoft.VisualBasic;
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using static AlleVia.SMAP.PartEditor.EditFilePropGrid;

namespace AlleVia.SMAP.PartEditor
{
    public class EditFilePropGrid : C1FlexGrid, I_EditControl
    {
        private readonly IContainer components;

        public delegate void ActRowChangeEventHandler(int rowOld, int rowNew);
        public event ActRowChangeEventHandler ActRowChange;

        public delegate void FilePropSelectedEventHandler(PROP_CLASS nPropClass);
        public event FilePropSelectedEventHandler FilePropSelected;

        /// <summary>
        /// Row 0 is the fixed header, so selecting it does nothing, and moving between cells of the
        /// same row raises no events. The stored class is unboxed as int before narrowing to short,
        /// and a failed read is swallowed so a selection never throws.
        /// </summary>
        private void fxgEditCharacteristics_AfterRowColChange(object sender, RangeEventArgs e)
        {
            if (e.NewRange.r1 < 1)
                return;
            if (e.OldRange.r1 == e.NewRange.r1)
                return;
            if (ActRowChange is not null)
                ActRowChange(e.OldRange.r1, e.NewRange.r1);

            try
            {
                if (FilePropSelected is not null)
                    FilePropSelected((PROP_CLASS)(short)(int)this.Rows[e.NewRange.r1]["_nPropClass"]);
            }
            catch (Exception)
            {
            }
        }

        private EditReport _er;
        /// <summary>
        /// The setter moves the CharsChanged subscription from the old report to the new one, so
        /// the grid is never notified by a report it no longer shows.
        /// </summary>
        protected EditReport er
        {
            get { return _er; }
            set
            {
                if (_er is not null)
                    (_er).CharsChanged -= OnCharsChanged;

                _er = value;

                if (_er is not null)
                    (_er).CharsChanged += OnCharsChanged;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public virtual EditReport Report
        {
            get
            {
                return er;
            }
            set
            {
                er = value;
            }
        }

        /// <summary>
        /// er must already be set, since every step reads er.data.FileProps.
        /// </summary>
        public virtual void LoadData()
        {
            DataSource = er.data.FileProps;

            // A temporary view sorted by class, then name, writes each row's position into _nSort;
            // for example, class 0 rows "A" and "B" and a class 1 row "A" get 0, 1 and 2.
            using (DataView dv = new DataView(er.data.FileProps))
            {
                dv.Sort = "_nPropClass,strName";
                for (int i = 0, loopTo = dv.Count - 1; i <= loopTo; i++)
                    dv[i].Row["_nSort"] = i;
            }

            er.data.FileProps.DefaultView.Sort = "_nSort";
            // Resetting makes the next AddCustom start numbering from the row count again.
            nMaxSort = -1;

            SetGrid();
        }

        public bool ReloadOnSwitch
        {
            get { return false; }
        }

        protected virtual void OnCharsChanged()
        {
        }

        public event WantFocusEventHandler WantFocus;
        public delegate void WantFocusEventHandler();

        private int nMaxSort = -1;

        /// <summary>
        /// A true result from er.OnValidating means custom validation failed. After that, each
        /// CUSTOM row needs a non-empty name that PropMan.CheckCustomName accepts, and the first
        /// failure raises WantFocus and returns false.
        /// </summary>
        public virtual bool Validate(PART_TYPE pt, LogMan lm)
        {
            var VldEvt = new ValidatingEventArgs(pt, er.InfoPM);
            if (er.OnValidating(VldEvt))
            {
                er.bCustomValidationFailed = true;
                return false;
            }

            foreach (EditDataSet.FilePropsRow row in er.data.FileProps)
            {
                if ((short)row._nPropClass == (short)PROP_CLASS.CUSTOM)
                {
                    if (Strings.Len(row.strName) == 0)
                    {
                        if (WantFocus is not null)
                            WantFocus();
                        // Only the empty name is logged here, since CheckCustomName gets the
                        // logger for its own failures.
                        lm.Log(LocalLRS.GetStr("strInvalidPropertyName") + " ''", MsgBoxStyle.Exclamation, LogMan.LOG_MODE.ALL);
                        return false;
                    }
                    else if (!PropMan.CheckCustomName(row.strName, (LogMan)PartEditorApp.lm))
                    {
                        if (WantFocus is not null)
                            WantFocus();
                        return false;
                    }
                }
            }
            return true;
        }

        public void SaveData()
        {
        }

        public void ShowInfo()
        {
        }

        public bool CanShowInfo()
        {
            return false;
        }

        protected int m_nVisCols = 0;

        /// <summary>
        /// Columns whose names contain an underscore, such as _nPropClass, _nSort and _idProp, stay
        /// hidden, and the count of visible columns sets their widths on resize.
        /// </summary>
        protected virtual void SetGrid()
        {
            m_nVisCols = 0;

            foreach (Column col in Cols)
            {
                col.Visible = col.Name.IndexOf('_') < 0;

                if (col.Visible)
                {
                    col.Caption = LocalLRS.GetStr(col.Name);
                    m_nVisCols += 1;
                }
            }

            UpdateView();
        }

        /// <summary>
        /// The handlers are attached before InitializeComponent, the minimum row height is scaled
        /// by the screen ratio, and a failure while adding grid styles is ignored.
        /// </summary>
        public EditFilePropGrid()
        {
            AfterEdit += fxgEditFileProps_AfterEdit;
            BeforeEdit += fxgEditFileProps_BeforeEdit;
            Resize += fxgEdit_Resize;
            AfterRowColChange += fxgEditCharacteristics_AfterRowColChange;

            InitializeComponent();

            Rows.MinSize = (int)(15d * AlleVia.SMAP.Base.Utils.GetScreenRatioY2());

            try
            {
                AlleVia.SMAP.Base.Controls.Utils.AddGridStyles(this);
            }
            catch (Exception ex)
            {
            }
        }

        private void InitializeComponent()
        {
            ((ISupportInitialize)this).BeginInit();
            BackColor = SystemColors.Window;
            BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            ColumnInfo = "2,0,0,0,0,90,Columns:0{Width:122;}\t1{Width:124;}\t";
            Dock = DockStyle.Fill;
            ExtendLastCol = true;
            ForeColor = SystemColors.WindowText;
            Location = new Point(0, 0);
            Name = "fxgFileProps";
            Rows.Count = 1;
            Size = new Size(452, 253);
            Styles = new CellStyleCollection(
                "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;}\t" +
                "Highlight{BackColor:Highlight;ForeColor:HighlightText;}\t" +
                "Search{BackColor:Highlight;ForeColor:HighlightText;}\t" +
                "Frozen{BackColor:Beige;}\t" +
                "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\t" +
                "GrandTotal{BackColor:Black;ForeColor:White;}\t" +
                "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t");
            AllowSorting = AllowSortingEnum.None;
            AllowAddNew = false;
            SelectionMode = SelectionModeEnum.Cell;
            ((ISupportInitialize)this).EndInit();
        }

        public virtual void SetMode(EDIT_MODE em, PART_TYPE pt)
        {
            // Editing is on for EM_EDIT and every mode that comes after it in the enum.
            AllowEditing = em >= EDIT_MODE.EM_EDIT;
        }

        public virtual void UpdateView()
        {
            if (DataSource is not null)
            {
                foreach (Row row in Rows)
                {
                    if (row.Index >= Rows.Fixed)
                    {
                        try
                        {
                            // The style name is the upper-cased class name, so a CUSTOM row uses
                            // the "CUSTOM" style; if the lookup fails, the row keeps its current
                            // style or falls back to Normal.
                            row.Style = Styles[((PROP_CLASS)(short)(int)row["_nPropClass"]).ToString().ToUpper()];
                        }
                        catch (Exception ex)
                        {
                            if (row.Style is null)
                            {
                                row.Style = Styles.Normal;
                            }
                        }
                    }
                }
            }

            fxgEdit_Resize(null, null);
        }

        protected void fxgEdit_Resize(object sender, EventArgs e)
        {
            // Before SetGrid has counted any visible columns this returns, so there is no division
            // by zero.
            if (m_nVisCols < 1)
                return;

            foreach (Column col in Cols)
            {
                // Each column gets an equal share of 95% of the width; with a width of 452 and 2
                // visible columns that is 214.7, which rounds to 215. Visibility is set again
                // afterwards.
                col.Width = Convert.ToInt32(Width * 0.95d / m_nVisCols);
                col.Visible = col.Name.IndexOf('_') < 0;
            }
        }

        protected virtual void fxgEditFileProps_BeforeEdit(object sender, RowColEventArgs e)
        {
            try
            {
                // Names of STANDARD and CAD properties can't be changed, so editing their name
                // cell is cancelled.
                if (Cols[e.Col].Name == "strName")
                {
                    PROP_CLASS nPropClass = (PROP_CLASS)Rows[e.Row]["_nPropClass"];
                    if ((nPropClass == PROP_CLASS.STANDARD) | (nPropClass == PROP_CLASS.CAD))
                    {
                        e.Cancel = true;
                    }
                }
            }
            catch (Exception ex)
            {
            }
        }
        private void fxgEditFileProps_AfterEdit(object sender, RowColEventArgs e)
        {
            try
            {
                // A name that CheckCustomName rejects is cleared, and Validate then rejects the
                // empty name.
                if (Cols[e.Col].Name == "strName" && !PropMan.CheckCustomName(Convert.ToString(Rows[e.Row]["strName"]), (LogMan)PartEditorApp.lm))
                {
                    Rows[e.Row]["strName"] = "";
                }
            }
            catch(Exception ex)
            {
                ((LogMan)PartEditorApp.lm).Log(ex, LogMan.LOG_MODE.ALL);
            }
            UpdateView();
        }

        public void AddCustom()
        {
            try
            {
                EditDataSet.FilePropsRow row = er.data.FileProps.NewFilePropsRow();
                row._nPropClass = (short)PROP_CLASS.CUSTOM;

                // The first add after LoadData starts at the row count and later adds go up by
                // one; with 5 rows loaded, the new rows get _idProp -5 and _nSort 5, then -6 and
                // 6.
                if (nMaxSort < 0)
                    nMaxSort = er.data.FileProps.Rows.Count;
                else
                    nMaxSort += 1;

                // The id is negated, so each new row gets its own negative key for FindBy_idProp.
                row._idProp = -nMaxSort;
                row._nSort = nMaxSort;

                row.strName = "";
                row.strValue = "";

                er.data.FileProps.AddFilePropsRow(row);

                if (FilePropSelected is not null)
                    FilePropSelected(PROP_CLASS.PROP_NONE);

                UpdateView();

                // The new row has the largest _nSort, so in the _nSort-ordered view it is the last
                // grid row, where editing starts in column 0.
                StartEditing(Rows.Count - 1, 0);
            }
            catch (Exception ex)
            {
                ((LogMan)PartEditorApp.lm).Log(ex, LogMan.LOG_MODE.ALL);
            }
        }

        public void DelCustom()
        {
            try
            {
                // The row is found by the _idProp of the current grid row, and any failure is
                // logged instead of thrown.
                er.data.FileProps.FindBy_idProp(Convert.ToInt32(Rows[Row]["_idProp"])).Delete();

                UpdateView();

                if (FilePropSelected is not null)
                    FilePropSelected(PROP_CLASS.PROP_NONE);
            }
            catch (Exception ex)
            {
                ((LogMan)PartEditorApp.lm).Log(ex, LogMan.LOG_MODE.ALL);
            }
        }
    }
}
