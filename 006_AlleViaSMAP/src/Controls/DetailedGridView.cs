/*
 * Shows property name/value rows in a FlexGrid and reports which data row the user selects.
 * PropItemGrid builds a three-column DataTable from an IItemStream and binds it through its
 * DataSource setter, which then calls SetGrid. SetGrid hides columns whose names contain '_',
 * captions and counts the rest, then calls UpdateView. UpdateView styles each data row by its
 * property class and calls OnResize, which spreads the width across the counted columns.
 */
using System;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;

namespace AlleVia.SMAP.Controls
{
    public class PropGrid:C1.Win.C1FlexGrid.C1FlexGrid
    {
        private readonly System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Visible column count set by SetGrid; while it is zero, OnResize leaves column widths and
        /// visibility alone.
        /// </summary>
        protected int m_nVisCols = 0;

        public PropGrid()
        {
            this.AfterRowColChange += new RangeEventHandler(this.fxgEditCharacteristics_AfterRowColChange);
            this.InitializeComponent();
            try
            {
                // Extra grid styles are optional here; any failure while adding them is ignored.
                AlleVia.SMAP.Base.Controls.Utils.AddGridStyles(this);
            }
            catch (Exception)
            {
            }
        }

        private void InitializeComponent()
        {
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.BackColor = System.Drawing.SystemColors.Window;
            this.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.ColumnInfo = "2,0,0,0,0,90,Columns:0{Width:122;}\t1{Width:124;}\t";
            this.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ExtendLastCol = true;
            this.ForeColor = System.Drawing.SystemColors.WindowText;
            this.Location = new System.Drawing.Point(0, 0);
            this.Name = "fxgFileProps";
            this.Rows.Count = 1;
            this.Size = new System.Drawing.Size(452, 253);
            this.Styles = new C1.Win.C1FlexGrid.CellStyleCollection("Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both" +
        ";}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tSearch{BackColor:High" +
        "light;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tEmptyArea{BackColor:Ap" +
        "pWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;Fore" +
        "Color:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{B" +
        "ackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;" +
        "ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtota" +
        "l4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDa" +
        "rk;ForeColor:White;}\t");
            this.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
            this.AllowAddNew = false;
            this.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
        }

        private void fxgEditCharacteristics_AfterRowColChange(object sender, RangeEventArgs e)
        {
            ActRowChangeEventHandler _arc;
            FilePropSelectedEventHandler _fpse;

            // Events fire only when the new current row is at index 1 or above and differs from
            // the old row, so moving between columns in one row raises nothing.
            if (e.NewRange.r1 >= 1)
                if (e.OldRange.r1 != e.NewRange.r1)
                {
                    if ((_arc = this.ActRowChange) != null) _arc(e.OldRange.r1, e.NewRange.r1);
                    try
                    {
                        // Passes the row's hidden _nPropClass value; a failed cast or handler
                        // exception is ignored.
                        if ((_fpse = this.FilePropSelected) != null) _fpse((AlleVia.Common.Streams.PROP_CLASS)this.Rows[e.NewRange.r1]["_nPropClass"]);
                    }
                    catch (Exception)
                    {
                    }
                }
        }

        protected override void OnResize(EventArgs e)
        {
            if (this.m_nVisCols >= 1)
            {
                foreach (C1.Win.C1FlexGrid.Column column in this.Cols)
                {
                    // Every column, hidden ones too, gets 95% of the grid width split by the
                    // visible count: width 452 with 2 visible columns gives 429.4 / 2 = 214.7,
                    // rounded to 215.
                    column.Width = Convert.ToInt32((double)((Width * 0.95) / ((double)this.m_nVisCols)));
                    column.Visible = column.Name.IndexOf('_') < 0;
                }
            }
            // UpdateView calls this with null, so an empty EventArgs is passed on instead.
            base.OnResize(e ?? EventArgs.Empty);
        }

        protected virtual void SetGrid()
        {
            this.m_nVisCols = 0;
            foreach (C1.Win.C1FlexGrid.Column column in this.Cols)
            {
                column.Visible = column.Name.IndexOf('_') < 0;
                if (column.Visible == true)
                {
                    column.Caption = AlleVia.SMAP.Base.LocalLRS.GetStr(column.Name, null, default(AlleVia.Common.Language));
                    this.m_nVisCols += 1;
                }
            }
            this.UpdateView();
        }

        public virtual void UpdateView()
        {
            if (this.DataSource != null)
            {
                foreach (C1.Win.C1FlexGrid.Row row in this.Rows)
                {
                    if (row.Index >= this.Rows.Fixed)
                    {
                        try
                        {
                            // Looks up a style named after the upper-cased PROP_CLASS value; if
                            // the lookup or cast fails, the row keeps its style or falls back to
                            // Normal.
                            row.Style = this.Styles[((AlleVia.Common.Streams.PROP_CLASS)row["_nPropClass"]).ToString().ToUpper()];
                        }
                        catch (Exception)
                        {
                            if (row.Style == null)
                                row.Style = this.Styles.Normal;
                        }
                    }
                }
            }
            this.OnResize(null);
        }
        public delegate void ActRowChangeEventHandler(int rowOld,int rowNew);
        public event ActRowChangeEventHandler ActRowChange;
        public delegate void FilePropSelectedEventHandler(AlleVia.Common.Streams.PROP_CLASS nPropClass);
        public event FilePropSelectedEventHandler FilePropSelected;
    }
    public class PropItemGrid : PropGrid
    {
        protected System.Data.DataTable dt;
	    protected AlleVia.Common.Streams.IItemStream m_ds;
        public new AlleVia.Common.Streams.IItemStream DataSource
	    {
		    get
		    {
			    return m_ds;
            }
		    set
		    {	
			    // Setting a stream clears old rows, fills the unit view (var -1) and accepts it as
			    // the baseline that later FillVariantData(-1) calls roll back to.
			    m_ds = value;
                this.Redraw = false;
			    if (m_ds == null)
			    {
				    base.DataSource = null;
			    }
			    else
			    {
				    if (this.dt != null)
				        this.dt.Rows.Clear();
				    this.FillVariantData(-1);
				    this.dt.AcceptChanges();                   
				    base.DataSource = this.dt;
			    }
			    SetGrid();
			    this.Redraw = true;
		    }
	    }

        protected void OnCreateDataTable()
        {
            if (this.dt != null)
                this.dt.Dispose();
            this.dt = new System.Data.DataTable();
            this.dt.Columns.Add("strName", System.Type.GetType("System.String"));
            this.dt.Columns.Add("strValue", System.Type.GetType("System.String"));
            // Hidden by SetGrid because the name contains '_', yet still read for styling and
            // selection events.
            this.dt.Columns.Add("_nPropClass", System.Type.GetType("System.Int32"));
            this.dt.AcceptChanges();
        }
        public void FillVariantData(int var)
        {
            bool redraw=this.Redraw;
            this.Redraw = false;
            if (this.dt == null)
                this.OnCreateDataTable();
            if (this.m_ds == null) return;
            // A negative var with rows present reverts the table to its last accepted state rather
            // than reading the stream again.
            if (var < 0 && this.dt.Rows.Count > 0)
            {
                this.dt.RejectChanges();
            }
            else
            {
                this.dt.Rows.Clear();

                foreach (AlleVia.Common.Streams.PropItem pItem in this.m_ds.PropItemArray(var))
                {
                    // A negative var fills the value column with units; other values put the
                    // variant's display value with unit there.
                    if (var < 0)
                        this.dt.Rows.Add(new object[] { pItem.strFullName, pItem.strUnit, pItem.nPropClass });
                    else
                        this.dt.Rows.Add(new object[] { pItem.strFullName, pItem.strDisplayValueWithUnit, pItem.nPropClass });
                }
            }
            this.UpdateView();
            // Restores the caller's Redraw setting, so nested calls from the DataSource setter
            // keep redraw off.
            this.Redraw = redraw;
        }
    }
}
