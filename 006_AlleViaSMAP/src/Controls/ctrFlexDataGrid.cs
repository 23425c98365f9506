/*
 * Shows the tables of a DataSet in a C1FlexGrid one at a time, with a toolbar above it holding one
 * push button per table. Assigning BindDataSet or BindDataTable calls Rebind, which rebuilds the
 * buttons and shows the first table. Clicking a button looks its table up by the button's text and
 * swaps the grid's DataSource, and F5 runs Rebind again. The field ds is the state all three paths
 * share, and each path clears the table's DefaultView row filter before showing it.
 */
using C1.Win.C1FlexGrid;
using AlleVia.SMAP.Base.Controls;
using System;
using System.Data;
using System.Windows.Forms;
using static Microsoft.VisualBasic.Strings;

namespace AlleVia.SMAP.Controls
{
    public class ctrFlexDataGrid : System.Windows.Forms.UserControl
    {

        // UserControl overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        private System.Windows.Forms.ToolBar withEventsField_tlb;
        /// <summary>
        /// The setter moves the ButtonClick handler from the old toolbar to the new one, so the
        /// assignment in InitializeComponent is what wires tlb_ButtonClick.
        /// </summary>
        internal System.Windows.Forms.ToolBar tlb
        {
            get { return withEventsField_tlb; }
            set
            {
                if (withEventsField_tlb != null)
                {
                    withEventsField_tlb.ButtonClick -= tlb_ButtonClick;
                }
                withEventsField_tlb = value;
                if (withEventsField_tlb != null)
                {
                    withEventsField_tlb.ButtonClick += tlb_ButtonClick;
                }
            }
        }

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            tlb = new System.Windows.Forms.ToolBar();
            fxg = new C1.Win.C1FlexGrid.C1FlexGrid();
            ((System.ComponentModel.ISupportInitialize)fxg).BeginInit();
            SuspendLayout();
            // 
            // tlb
            // 
            tlb.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
            tlb.DropDownArrows = true;
            tlb.Location = new System.Drawing.Point(0, 0);
            tlb.Name = "tlb";
            tlb.ShowToolTips = true;
            tlb.Size = new System.Drawing.Size(96, 42);
            tlb.TabIndex = 0;
            // 
            // fxg
            // 
            fxg.AllowAddNew = true;
            fxg.AllowDelete = true;
            fxg.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows;
            fxg.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.MultiColumn;
            fxg.BackColor = System.Drawing.SystemColors.Window;
            fxg.ColumnInfo = "0,0,0,0,0,85,Columns:";
            fxg.Dock = System.Windows.Forms.DockStyle.Fill;
            fxg.ForeColor = System.Drawing.SystemColors.WindowText;
            fxg.Location = new System.Drawing.Point(0, 42);
            fxg.Name = "fxg";
            fxg.Rows.Count = 11;
            fxg.Size = new System.Drawing.Size(96, 62);
            fxg.Styles = new CellStyleCollection("Alternate{BackColor:ScrollBar;}\tFixed{BackColor:Control;ForeColor:ControlText;" + "Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:Highl" + "ightText;}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen" + "{BackColor:Beige;}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDa" + "rkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{Back" + "Color:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark" + ";ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\t" + "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:Co" + "ntrolDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColo" + "r:White;}\t");
            fxg.TabIndex = 1;
            // 
            // ctrFlexDataGrid
            // 
            Controls.Add(fxg);
            Controls.Add(tlb);
            Name = "ctrFlexDataGrid";
            Size = new System.Drawing.Size(96, 104);
            ((System.ComponentModel.ISupportInitialize)fxg).EndInit();
            ResumeLayout(false);
        }

        public C1.Win.C1FlexGrid.C1FlexGrid fxg;
        /// <summary>
        /// The grid's KeyDown is hooked after InitializeComponent because fxg is null until then;
        /// hooking both the control and the grid makes F5 work whichever of them has focus.
        /// </summary>
        public ctrFlexDataGrid()
        {
            KeyDown += ctrFlexDataGrid_KeyDown;
            InitializeComponent();
            fxg.KeyDown += ctrFlexDataGrid_KeyDown;
        }


        private DataSet ds;
        public DataSet BindDataSet
        {
            get { return ds; }
            set
            {
                ds = value;
                // Null empties the toolbar and unbinds the grid; any other set is shown at once
                // through Rebind.
                if (ds is null)
                {
                    tlb.Buttons.Clear();
                    fxg.DataSource = null;
                }
                else
                {
                    Rebind();
                }
            }
        }

        /// <summary>
        /// The getter returns the first table of ds, or null when no set is bound; a bound set with
        /// no tables makes Tables[0] throw.
        /// </summary>
        public DataTable BindDataTable
        {
            get
            {
                if (ds is null)
                {
                    return null;
                }
                else
                {
                    return ds.Tables[0];
                }
            }

            set
            {
                if (value is null)
                {
                    tlb.Buttons.Clear();
                    fxg.DataSource = null;
                }
                else
                {
                    // The table is added to whatever set is already held, so binding a second
                    // table adds a second button. DataTableCollection.Add throws when a table of
                    // the same name is already there, and that exception reaches the caller.
                    if (ds is null)
                    {
                        ds = new DataSet();
                    }
                    ds.Tables.Add(value);
                    Rebind();
                }
            }
        }

        /// <summary>
        /// Needs ds to be non-null, which every caller checks first. Example: tables "A" and "B"
        /// give buttons A (pushed) and B, and the grid shows A. A set with no tables leaves the
        /// toolbar empty and the grid unbound.
        /// </summary>
        protected void Rebind()
        {
            tlb.Buttons.Clear();
            fxg.DataSource = null;
            foreach (DataTable dt in ds.Tables)
            {
                var btn = new ToolBarButton() { Text = dt.TableName, Style = ToolBarButtonStyle.PushButton, Pushed = false };
                tlb.Buttons.Add(btn);
                dt.DefaultView.RowFilter = "";
                // DataSource was set to null just before the loop, so only the first table binds
                // the grid; each later table only gets a button.
                if (fxg.DataSource is null)
                {
                    fxg.DataSource = dt;
                    btn.Pushed = true;
                }
            }
        }

        /// <summary>
        /// Buttons and tables are matched only through TableName, so the clicked button's Text
        /// selects the table. Any exception raised here is shown in a warning box captioned with
        /// the parent form's title.
        /// </summary>
        private void tlb_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
        {
            try
            {
                foreach (ToolBarButton btn in tlb.Buttons)
                {
                    if (btn.Pushed)
                    {
                        btn.Pushed = false;
                    }
                }
                e.Button.Pushed = true;
                var dt = ds.Tables[e.Button.Text];
                dt.DefaultView.RowFilter = "";
                fxg.DataSource = dt;
            }
            catch (Exception ex)
            {
                MsgBox.Create().Show(ex.ToString(), MessageBoxIcon.Warning, FindForm()?.Text);
            }
        }

        private void ctrFlexDataGrid_KeyDown(object sender, KeyEventArgs e)
        {
            // Rebinding resets every row filter and returns the grid to the first table, whichever
            // button was pushed before.
            if (e.KeyCode == Keys.F5 && ds != null)
            {
                Rebind();
                e.Handled = true;
            }
        }
    }
}
