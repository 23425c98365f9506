/*
 * Edits the BC property items of the record in `er` as a grid. `LoadData` binds `er.data.BC`, and
 * `SetMode` lets only the value and unit columns be edited, and only from the properties mode up.
 * When the active row changes, the previous item's value cell is written back, the item is
 * reloaded, and the new row's item is looked up by its `_idProp` cell, cloned and passed to
 * `ItemSelected`. `BeforeEdit` fills the combo lists, and `AfterEdit` writes the edited cell into
 * the current item. `bValChecked` stops a value that `AfterEdit` already applied from being
 * applied again on the next row change.
 */
using System;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using System.ComponentModel;
using C1.Win.C1FlexGrid;
using Microsoft.VisualBasic;

namespace AlleVia.SMAP.PartEditor
{
    public class EditBCGrid : EditFilePropGrid
    {

        private IContainer components;
        /// <summary>
        /// `pi` is the item of the active row; `opi` is a clone made when that row was selected,
        /// put back into `pi` if writing the value back throws.
        /// </summary>
        protected AlleVia.Common.Streams.PropItem pi, opi;
        /// <summary>
        /// Set only when the last `AfterEdit` applied the `strValue` cell, and cleared at the start
        /// of each `AfterEdit`.
        /// </summary>
        private bool bValChecked;
        public EditBCGrid() : base()
        {
            this.AfterEdit += new RowColEventHandler(fxgEditBC_AfterEdit);
            this.BeforeEdit += new RowColEventHandler(fxgEditBC_BeforeEdit);
            this.ActRowChange += this.fxgEditBC_ActRowChange;
            InitializeComponent();
            this.Styles.Normal.BackColor = System.Drawing.Color.LightSalmon;
        }

        public delegate void ItemSelectedEventHandler(AlleVia.Common.Streams.PropItem pi);

        /// <summary>
        /// Exceptions from the base disposal are caught and ignored, so disposing never throws from
        /// there.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if ((disposing && (components != null)))
                components.Dispose();
            try
            {
                base.Dispose(disposing);
            }
            catch
            {
            }
        }
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
        public override void LoadData()
        {
            this.DataSource = er.data.BC;
            SetGrid();
        }
        public override void SetMode(EDIT_MODE em, PART_TYPE pt)
        {
            {
                // The column lookups below need bound columns, so nothing is set while no data is
                // bound.
                if (this.DataSource == null) return;
            }
            RowCol withBlock = this.Cols["strName"];
            withBlock.AllowEditing = (false);
            withBlock = this.Cols["strValue"];
            // Compares the enum values as integers: every mode at or above `eMProperties` allows
            // editing the value and unit cells.
            withBlock.AllowEditing = ((int) em >= (int) EDIT_MODE.eMProperties);
            withBlock = this.Cols["strUnitClass"];
            withBlock.AllowEditing = (false);
            withBlock = this.Cols["strUnit"];
            withBlock.AllowEditing = ((int) em >= (int) EDIT_MODE.eMProperties);
        }
        public override bool Validate(PART_TYPE pt, LogMan lm)
        {
            return true;
        }
        public override void UpdateView()
        {
            if (this.DataSource != null)
            {
                foreach (Row r in this.Rows)
                {
                    {
                        // Only rows below the fixed header rows that have no style of their own
                        // get the BC style.
                        if (((r.Index >= this.Rows.Fixed) & (r.Style == null))) 
                        {
                            r.Style = this.Styles["BC"];
                        }
                    }
                }
            }
            this.fxgEdit_Resize(null, null);
        }

        /// <summary>
        /// These three virtual members let a derived grid reuse the row-change logic with another
        /// item collection, reload routine and clone.
        /// </summary>
        protected virtual Collection colItems => er.colBCItems;

        protected virtual void LoadItem(PropItem pi)
        {
            er.LoadBCItem(pi);
        }
        protected virtual PropItem CloneItem(PropItem pi)
        {
            return (pi as AlleVia.Common.Streams.BCStream.BCItem).Clone();
        }
        public event ItemSelectedEventHandler ItemSelected;

        private void fxgEditBC_ActRowChange(int rowOld, int rowNew)
        {
            // A negative `rowOld` means there was no previous row, so there is nothing to write
            // back.
            if ((this.pi != null) & (rowOld >= 0))
            {
                if (!bValChecked)
                {
                    try
                    {
                        this.pi.setDisplayValue(Convert.ToString(Rows[rowOld]["strValue"]));
                    }
                    catch (Exception ex)
                    {
                        PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
                        // If the old row's text cannot be set as the value, the clone taken at
                        // selection replaces the item, so later reloads use the earlier state.
                        this.pi = this.opi;
                    }
                }
                if (pi != null)
                {
                    try
                    {
                        LoadItem(pi);
                    }
                    catch(Exception ex)
                    {
                        PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
                    }
                }
                UpdateView();
            }
            try
            {
                // Any failure here, such as an absent key or a failed cast or clone, clears both
                // items and raises `ItemSelected` with null.
                pi = colItems[Convert.ToString(Rows[rowNew]["_idProp"])] as PropItem ;
                opi = CloneItem(pi);
                ItemSelected?.Invoke(pi);
            }
            catch (Exception)
            {
                pi = null;
                opi = null;
                ItemSelected?.Invoke(null);
            }
        }

        protected void fxgEditBC_BeforeEdit(object sender, RowColEventArgs e)
        {
            if (pi == null)
                return;
            try
            {
                switch (this.Cols[e.Col].Name)
                {
                    case "strUnit":
                        // With no unit class there is no list to pick from, so the combo is
                        // emptied.
                        if (this.pi.nUnitClass == AlleVia.Common.Streams.UNIT_CLASS.UC_UNDEFINED)
                        {
                            this.Cols["strUnit"].ComboList = "";
                        }
                        else
                        {
                            this.Cols["strUnit"].ComboList = AlleVia.Common.Streams.UnitMan.AllUnitStrings(pi.nUnitClass);
                            // With fewer than two units the edit is cancelled; for example, a
                            // class with one unit leaves nothing to choose.
                            if (AlleVia.Common.Streams.UnitMan.AllUnits(pi.nUnitClass).Count < 2)
                                e.Cancel = true;
                        }
                        break;
                    case "strValue":
                        if (pi.nUnitClass == AlleVia.Common.Streams.UNIT_CLASS.BOOLEAN)
                        {
                            // Boolean values are picked from a True/False combo; any other class
                            // is typed freely.
                            this.Cols["strValue"].ComboList = "True|False";
                        }
                        else
                        {
                            this.Cols["strValue"].ComboList = "";
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);

            }
        }
        protected void fxgEditBC_AfterEdit(object sender, RowColEventArgs e)
        {
            // An edit can end while no item is selected, so the item is looked up from the
            // selected row's `_idProp` cell instead.
            if (this.pi == null)
            {
                try
                {
                    pi = colItems[Convert.ToString(Rows[RowSel]["_idProp"])] as PropItem;
                }
                catch (Exception)
                {
                    pi = null;
                }
            }
            if (this.pi == null)
                return;

            bool bRefresh = false;
            this.bValChecked = false;
            try
            {
                switch (this.Cols[e.Col].Name)
                {
                    case "strName":
                        this.pi.strName = Convert.ToString(Rows[e.Row]["strName"]);
                        break;
                    case "strUnit":
                        this.pi.strUnit = Convert.ToString(Rows[e.Row]["strUnit"]);
                        // A unit change reloads the item and redraws the grid; name and value
                        // changes only restyle it.
                        bRefresh = true;
                        break;
                    case "strValue":
                        // Set before the call, so the next row change does not apply this cell
                        // again even if `setDisplayValue` throws.
                        this.bValChecked = true;
                        pi.setDisplayValue(Convert.ToString(Rows[e.Row]["strValue"]));
                        break;
                }
            }
            catch (Exception ex)
            {
                PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
            }
            if (bRefresh)
            {
                try
                {
                    LoadItem(pi);
                    Refresh();
                }
                catch (Exception ex)
                {
                    PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
                }
            }
            UpdateView();
        }
    }
}
