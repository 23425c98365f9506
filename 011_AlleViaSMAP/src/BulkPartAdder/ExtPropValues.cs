/*
 * Provides a two-pane editor for a report's extending properties. The left grid lists the report's
 * property rows, sorted by class and name. The right grid shows the value rows of whichever
 * property is selected. Assigning Report binds the left grid through RebindReport and SetGrid,
 * which then shows the values of the first property. Selecting a property, or finishing an edit,
 * first makes sure each property has value rows for indices 0 up to its count minus one, then
 * filters the right grid to the current property, whose id is kept in idpval.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using AlleVia.Common;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.Common.Streams;

namespace AlleVia.SMAP.BulkPartAdder
{
    /// <summary>
    /// Nothing is bound to the grids until Report is assigned or RebindReport is called.
    /// </summary>
    public class ExtPropValues : ControlC, I_SingleLangConsumer
    {

        public ExtPropValues() : base()
        {
            //This call is required by the designer.
            InitializeComponent();

            //Add any initialization after the InitializeComponent() call.
            fxgProps.AfterEdit += new C1.Win.C1FlexGrid.RowColEventHandler(fxgProps_AfterEdit);
            fxgProps.Resize += new System.EventHandler(fxgProps_Resize);
            fxgProps.BeforeEdit += new C1.Win.C1FlexGrid.RowColEventHandler(fxgProps_BeforeEdit);
            fxgProps.RowColChange += new System.EventHandler(fxgProps_RowColChange);
            // Errors from applying the shared grid styles are swallowed, so the control still
            // constructs without them.
            try
            {
                Base.Controls.Utils.AddGridStyles(fxgProps);
            }
            catch (Exception ex)
            {
            }
        }

        //Control 1.0 overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing && components is object)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(ExtPropValues));
            this.spcPropsVals = new System.Windows.Forms.SplitContainer();
            this.nudCount = new AlleVia.Common.UserInterfaces.Controls.IntegerInputC();
            this.lblProps = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.fxgProps = new C1.Win.C1FlexGrid.C1FlexGrid();
            this.lblValues = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.fxgValues = new C1.Win.C1FlexGrid.C1FlexGrid();
            ((System.ComponentModel.ISupportInitialize)this.langRes1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.spcPropsVals).BeginInit();
            this.spcPropsVals.Panel1.SuspendLayout();
            this.spcPropsVals.Panel2.SuspendLayout();
            this.spcPropsVals.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)this.nudCount).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.fxgProps).BeginInit();
            ((System.ComponentModel.ISupportInitialize)this.fxgValues).BeginInit();
            this.SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.CallInEndInit = true;
            this.langRes1.ControlClass = "ExtPropValues";
            // 
            // spcPropsVals
            // 
            this.spcPropsVals.Dock = System.Windows.Forms.DockStyle.Fill;
            this.spcPropsVals.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.spcPropsVals, AlleVia.Common.LRSOption.None);
            this.spcPropsVals.Name = "spcPropsVals";
            // 
            // spcPropsVals.Panel1
            // 
            this.spcPropsVals.Panel1.Controls.Add(this.nudCount);
            this.spcPropsVals.Panel1.Controls.Add(this.lblProps);
            this.spcPropsVals.Panel1.Controls.Add(this.fxgProps);
            this.langRes1.SetLRSable(this.spcPropsVals.Panel1, AlleVia.Common.LRSOption.Both);
            this.spcPropsVals.Panel1MinSize = 250;
            // 
            // spcPropsVals.Panel2
            // 
            this.spcPropsVals.Panel2.Controls.Add(this.lblValues);
            this.spcPropsVals.Panel2.Controls.Add(this.fxgValues);
            this.langRes1.SetLRSable(this.spcPropsVals.Panel2, AlleVia.Common.LRSOption.Both);
            this.spcPropsVals.Panel2MinSize = 100;
            this.spcPropsVals.Size = new System.Drawing.Size(470, 347);
            this.spcPropsVals.SplitterDistance = 274;
            this.spcPropsVals.TabIndex = 0;
            // 
            // nudCount
            // 
            this.nudCount.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.nudCount.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.nudCount.Location = new System.Drawing.Point(188, 6);
            this.langRes1.SetLRSable(this.nudCount, AlleVia.Common.LRSOption.None);
            this.nudCount.MaxValue = 999;
            this.nudCount.MinValue = 1;
            this.nudCount.Name = "nudCount";
            this.nudCount.ShowUpDown = true;
            this.nudCount.Size = new System.Drawing.Size(68, 21);
            this.nudCount.TabIndex = 1;
            this.nudCount.Value = 1;
            this.nudCount.Visible = false;
            // 
            // lblProps
            // 
            this.lblProps.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblProps.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblProps.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblProps.Location = new System.Drawing.Point(10, 12);
            this.langRes1.SetLRSable(this.lblProps, AlleVia.Common.LRSOption.Both);
            this.lblProps.Name = "lblProps";
            this.lblProps.Size = new System.Drawing.Size(123, 16);
            this.lblProps.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblProps.TabIndex = 0;
            this.lblProps.Text = "Extending characteristics";
            // 
            // fxgProps
            // 
            this.fxgProps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.fxgProps.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
            this.fxgProps.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
            this.fxgProps.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.fxgProps.ColumnInfo = "2,0,0,0,0,100,Columns:";
            this.fxgProps.ExtendLastCol = true;
            this.fxgProps.Location = new System.Drawing.Point(3, 32);
            this.langRes1.SetLRSable(this.fxgProps, AlleVia.Common.LRSOption.None);
            this.fxgProps.Name = "fxgProps";
            this.fxgProps.Rows.Count = 1;
            this.fxgProps.Rows.DefaultSize = 20;
            this.fxgProps.Size = new System.Drawing.Size(268, 312);
            this.fxgProps.StyleInfo = resources.GetString("fxgProps.StyleInfo");
            this.fxgProps.TabIndex = 2;
            // 
            // lblValues
            // 
            this.lblValues.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblValues.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblValues.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblValues.Location = new System.Drawing.Point(13, 12);
            this.langRes1.SetLRSable(this.lblValues, AlleVia.Common.LRSOption.Both);
            this.lblValues.Name = "lblValues";
            this.lblValues.Size = new System.Drawing.Size(139, 16);
            this.lblValues.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblValues.TabIndex = 0;
            this.lblValues.Text = "Predefined values (optional)";
            // 
            // fxgValues
            // 
            this.fxgValues.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.fxgValues.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
            this.fxgValues.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
            this.fxgValues.AutoClipboard = true;
            this.fxgValues.AutoResize = true;
            this.fxgValues.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.fxgValues.ColumnInfo = "1,0,0,0,0,100,Columns:";
            this.fxgValues.ExtendLastCol = true;
            this.fxgValues.Location = new System.Drawing.Point(3, 32);
            this.langRes1.SetLRSable(this.fxgValues, AlleVia.Common.LRSOption.None);
            this.fxgValues.Name = "fxgValues";
            this.fxgValues.Rows.Count = 1;
            this.fxgValues.Rows.DefaultSize = 20;
            this.fxgValues.Size = new System.Drawing.Size(186, 312);
            this.fxgValues.StyleInfo = resources.GetString("fxgValues.StyleInfo");
            this.fxgValues.TabIndex = 1;
            // 
            // ExtPropValues
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.Controls.Add(this.spcPropsVals);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Both);
            this.Name = "ExtPropValues";
            this.Size = new System.Drawing.Size(470, 347);
            ((System.ComponentModel.ISupportInitialize)this.langRes1).EndInit();
            this.spcPropsVals.Panel1.ResumeLayout(false);
            this.spcPropsVals.Panel1.PerformLayout();
            this.spcPropsVals.Panel2.ResumeLayout(false);
            this.spcPropsVals.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)this.spcPropsVals).EndInit();
            this.spcPropsVals.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)this.nudCount).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.fxgProps).EndInit();
            ((System.ComponentModel.ISupportInitialize)this.fxgValues).EndInit();
            this.ResumeLayout(false);
        }
        internal C1.Win.C1FlexGrid.C1FlexGrid fxgProps;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblProps;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblValues;
        internal C1.Win.C1FlexGrid.C1FlexGrid fxgValues;
        internal AlleVia.Common.UserInterfaces.Controls.IntegerInputC nudCount;
        internal SplitContainer spcPropsVals;
        protected SingleLangEditReport er;
        /// <summary>
        /// Number of visible columns in fxgProps, counted by SetGrid; fxgProps_Resize does nothing
        /// while it is zero.
        /// </summary>
        protected int m_nVisCols;
        private DataView vals;
        /// <summary>
        /// Id of the property whose values fxgValues currently shows; -1 means none, so the next
        /// OnPropRowSelected always loads.
        /// </summary>
        private int idpval = -1;
        /// <summary>
        /// Id of the property that LoadVals recognised as the material property; only its value
        /// column gets materialCombo as editor.
        /// </summary>
        private int materialIDProp = -1;
        private readonly string sMaterialCombo;
        private ComboBox materialCombo;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public virtual SingleLangEditReport Report
        {
            get
            {
                return er;
            }

            set
            {
                // RebindReport dereferences Report at once, so assigning null throws here.
                er = value;
                RebindReport();
            }
        }

        public void RebindReport()
        {
            Report.ext.Props.DefaultView.Sort = "_nPropClass,strName";
            fxgProps.DataSource = Report.ext.Props.DefaultView;
            // Resetting idpval makes SetGrid's selection of the first property reload the values,
            // even if the new report reuses the same property id.
            idpval = -1;
            SetGrid();
        }

        public bool UpdateReport(bool onPrev)
        {
            // Only clears the data source's variables and always returns true; no grid data is
            // written back here.
            Report.DataSource.ClearVars();

            return true;
        }

        #region "DataGridView manipulation stuff"
        /// <summary>
        /// Sets the grid column headings (captions) for a grid using the LRS
        /// It also limits visible columns (with localization)
        /// </summary>
        protected void SetGrid()
        {
            m_nVisCols = 0;
            foreach (C1.Win.C1FlexGrid.Column col in fxgProps.Cols)
            {
                // Columns whose name contains an underscore, such as _idProp and _nPropClass, are
                // hidden; the rest get localized captions and are counted for the resize width
                // calculation.
                col.Visible = col.Name.IndexOf('_') < 0;
                if (col.Visible)
                {
                    col.Caption = AlleVia.SMAP.Base.LocalLRS.GetStr(col.Name);
                    m_nVisCols += 1;
                }
            }
            // The grid column is found by the ordinal of the count column in the Props table.
            var count = fxgProps.Cols[Report.ext.Props.nExtValCountColumn.Ordinal];
            // In edit mode the value count is read-only; otherwise it is edited with the hidden
            // nudCount spinner, which is limited to 1 to 999.
            if (BulkPartApp.EditMode)
            {
                count.Editor = null;
                count.AllowEditing = false;
            }
            else
            {
                count.Editor = nudCount;
                count.AllowEditing = true;
            }

            UpdateView();

            // Uses the table's first row, which need not be the first row of the sorted view.
            if (Report.ext.Props.Rows.Count > 0)
            {
                OnPropRowSelected(Report.ext.Props[0]._idProp);
            }
        }

        public virtual void UpdateView()
        {
            if (fxgProps.DataSource is object)
            {
                foreach (C1.Win.C1FlexGrid.Row r in fxgProps.Rows)
                {
                    if (r.Index >= fxgProps.Rows.Fixed)
                    {
                        try
                        {
                            // The row's _nPropClass value is converted to PROP_CLASS, and its
                            // upper-cased name is used as the style name. If that lookup throws,
                            // the row keeps its existing style, or gets Normal when it has none.
                            r.Style = fxgProps.Styles[((PROP_CLASS)(Int16)(int)r["_nPropClass"]).ToString().ToUpper()];
                        }
                        catch (Exception ex)
                        {
                            if (r.Style is null)
                                r.Style = fxgProps.Styles.Normal;
                        }
                    }
                }
            }
            // Re-applies the column widths after restyling.
            fxgProps_Resize(this, new EventArgs());
        }

        #endregion
        #region "Trap grid events"

        private void fxgProps_AfterEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            if (fxgProps.Cols[e.Col].Name == "nExtValCount")
            {
                // A count below 1 is reset to 1, so each property keeps at least one value row.
                // The missing value rows are then added and the current value list is reloaded.
                if (Convert.ToInt32(fxgProps.Rows[e.Row][e.Col]) < 1)
                {
                    fxgProps.Rows[e.Row][e.Col] = 1;
                }
            }
            UpdateVals();
            LoadVals(idpval);
        }

        private void fxgProps_Resize(object sender, EventArgs e)
        {
            if (m_nVisCols < 1)
            {
                return;
            }
            foreach (C1.Win.C1FlexGrid.Column col in fxgProps.Cols)
            {
                // Each column starts from an equal share of 95% of the control width before
                // AutoSizeCols fits it to content. For example, a width of 470 with 3 visible
                // columns gives 149 pixels each.
                col.Width = Convert.ToInt32(Width * 0.95 / m_nVisCols);
                col.Visible = col.Name.IndexOf('_') < 0;
            }
            fxgProps.AutoSizeCols();
        }

        private void fxgProps_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            // Only the value count and bAddToPartName cells may be edited; every other edit is
            // cancelled.
            e.Cancel = fxgProps.Cols[e.Col].Name != "nExtValCount" && fxgProps.Cols[e.Col].Name != "bAddToPartName";
        }

        private void UpdateVals()
        {
            foreach (ExtPropSet.PropsRow prop in Report.ext.Props)
            {
                // Adds an empty value row for each missing index from 0 to nExtValCount - 1. Rows
                // above a lowered count are not removed, only filtered out in LoadVals, so their
                // text shows again if the count is raised.
                for (int idx = 0, loopTo = prop.nExtValCount - 1; idx <= loopTo; idx++)
                {
                    if (Report.ext.ExtPropVal.FindBy_idProp_idVal(prop._idProp, idx) is null)
                    {
                        Report.ext.ExtPropVal.AddExtPropValRow(prop, idx, "", "");
                    }
                }
            }
        }

        private void LoadVals(int idProp)
        {
            // The view is created once per value table and reused, so column visibility and the
            // column 3 caption are set only on the first load for that table.
            if (vals is null || vals.Table != Report.ext.ExtPropVal)
            {
                vals = new DataView(Report.ext.ExtPropVal);
                fxgValues.DataSource = vals;
                foreach (C1.Win.C1FlexGrid.Column col in fxgValues.Cols)
                {
                    col.Visible = col.Name.IndexOf('_') < 0;
                }
                fxgValues.Cols[3].Caption = LocalLRS.GetStr(fxgValues.Cols[3].Name);
            }

            // Column 2 is captioned with the selected property's name and given half the grid
            // width.
            fxgValues.Cols[2].Caption = Report.ext.Props.FindBy_idProp(idProp).strName;
            fxgValues.Cols[2].Width = Convert.ToInt32(fxgValues.Width / 2);
            // The material property is recognised by its name matching the localized strMaterial
            // text for the report's language. Its combo is rebuilt each time that property is
            // loaded.
            if (Report.ext.Props.FindBy_idProp(idProp).strName == LocalLRS.GetMulStr("strMaterial", er.Lang))
            {
                materialCombo = Materials.GetMaterialsCombo(this);
                materialIDProp = idProp;
            }
            // For property 5 with a count of 3, the filter is "_idProp = 5 AND _idVal < 3", which
            // shows value indices 0 to 2. The table's default view gets the same filter.
            vals.RowFilter = "_idProp = " + idProp + " AND _idVal < " + Report.ext.Props.FindBy_idProp(idProp).nExtValCount;
            Report.ext.ExtPropVal.DefaultView.RowFilter = "_idProp = " + idProp + " AND _idVal < " + Report.ext.Props.FindBy_idProp(idProp).nExtValCount;
            idpval = idProp;
        }

        private void fxgProps_RowColChange(object sender, EventArgs e)
        {
            // Selections in the header row or the first column are ignored.
            if (fxgProps.Selection.r1 < 1 || fxgProps.Selection.c1 < 1)
                return;

            OnPropRowSelected(Convert.ToInt32(fxgProps.Rows[fxgProps.Selection.r1]["_idProp"]));
        }

        #endregion

        private void OnPropRowSelected(int idProp)
        {
            // Values are reloaded only when a different property is selected, but the editor of
            // column 2 is set again on every call.
            if (idProp != idpval)
            {
                UpdateVals();
                LoadVals(idProp);
            }
            if (idProp == materialIDProp & materialCombo is object)
            {
                fxgValues.Cols[2].Editor = materialCombo;
            }
            else
            {
                fxgValues.Cols[2].Editor = null;
            }
        }
    }
}
