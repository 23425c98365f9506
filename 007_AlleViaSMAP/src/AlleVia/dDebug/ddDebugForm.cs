/*
 * Builds a top-most tool window with a three-column grid for the DebugDisplay counters. It has one
 * row per ClassType name, in GetNames order, with both counts starting at zero.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.dDebug
{
    class ddDebugForm:Form
    {
        public ddDebugForm()
        {
            this.InitializeComponent();

            int b;
            string[] a;
            
            // Leaves only the header row, so data rows start at index 1 as DebugDisplay expects.
            flex.Rows.Count = 1;
            a = Enum.GetNames(typeof(ClassType));
            for (b = 0; b <= (a.Length - 1); b++)
            {
                C1.Win.C1FlexGrid.Row row;
                row = flex.Rows.Add();
                row[0] = a[b];
                row[1] = 0;
                row[2] = 0;
            }
        }

        internal C1.Win.C1FlexGrid.C1FlexGrid flex;

        private void InitializeComponent()
        {
            this.flex = new C1.Win.C1FlexGrid.C1FlexGrid();
            ((System.ComponentModel.ISupportInitialize)(this.flex)).BeginInit();
            this.SuspendLayout();
            // 
            // flex
            // 
            this.flex.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.flex.ColumnInfo = "3,0,0,0,0,85,Columns:0{Width:199;Caption:\"Class\";DataType:System.String;TextAlign:LeftCenter;}\t1{Width" +
                ":71;Caption:\"Count\";DataType:System.Int32;TextAlign:RightCenter;}\t2{Caption:\"Disposed\";DataType:Sys" +
                "tem.Int32;TextAlign:RightCenter;}\t";
            this.flex.ExtendLastCol = true;
            this.flex.Location = new System.Drawing.Point(8, 8);
            this.flex.Name = "flex";
            this.flex.Size = new System.Drawing.Size(360, 256);
            this.flex.Styles = new C1.Win.C1FlexGrid.CellStyleCollection("Normal{Font:Tahoma, 8.25pt;}\tFixed{BackColor:Control;ForeColor:ControlText;Border:Flat," +
                "1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tSearch{BackColor:High" +
                "light;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tEmptyArea{BackColor:AppWorkspace;B" +
                "order:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{Ba" +
                "ckColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:Whi" +
                "te;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDa" +
                "rk;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackCol" +
                "or:ControlDarkDark;ForeColor:White;}\t");
            this.flex.TabIndex = 0;
            // 
            // ddDebugForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(384, 278);
            this.Controls.Add(this.flex);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Name = "ddDebugForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.TopMost = true;
            ((System.ComponentModel.ISupportInitialize)(this.flex)).EndInit();
            this.ResumeLayout(false);

        }
    }
}
