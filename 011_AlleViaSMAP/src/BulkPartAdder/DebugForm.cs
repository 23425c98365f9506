// DebugForm.cs – Windows Forms code-behind for the BulkPartAdder Debug Form
using System.Drawing;
using System.Windows.Forms;
using AlleVia.SMAP.Controls;

namespace AlleVia.SMAP.BulkPartAdder
{
    /// <summary>
    /// Hosts one grid docked to fill the form, and turns closing into hiding so the same instance
    /// and its grid contents can be shown again.
    /// </summary>
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated]
    public class DebugForm : Form
    {
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Internal so other code in the assembly can fill this grid.
        /// </summary>
        internal ctrFlexDataGrid dg;

        private void DebugForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Cancelling the close keeps the form from being disposed.
            e.Cancel = true;
            this.Hide();
        }

        #region Windows Form Designer generated code

        public DebugForm()
        {
            this.FormClosing += DebugForm_FormClosing;
            this.InitializeComponent();
        }

        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            // InitializeComponent never assigns components, so it can still be null here.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.dg = new AlleVia.SMAP.Controls.ctrFlexDataGrid();
            this.SuspendLayout();
            this.dg.Location = new System.Drawing.Point(0, 0);
            this.dg.Name = "C1FlexGrid1";
            this.dg.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dg.Size = new System.Drawing.Size(100, 100);
            this.dg.TabIndex = 0;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(292, 273);
            this.Controls.Add(this.dg);
            this.Name = "DebugForm";
            this.Text = "DebugForm";
            this.ResumeLayout(false);
        }

        #endregion
    }
}
