using Microsoft.VisualBasic.CompilerServices;
namespace AlleVia.SMAP.Controls
{
	[DesignerGenerated()]
	public partial class ProgressForm : System.Windows.Forms.Form
	{
		//Form overrides dispose to clean up the component list.
		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			progressControls.Clear();
			try
			{ if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		//Required by the Windows Form Designer

		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.FlowLayoutPanel flpProgress;
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.flpProgress = new System.Windows.Forms.FlowLayoutPanel();
			this.SuspendLayout();
			//
			//flpProgress
			//
			this.flpProgress.AutoSize = true;
			this.flpProgress.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.flpProgress.Dock = System.Windows.Forms.DockStyle.Fill;
			this.flpProgress.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
			this.flpProgress.Location = new System.Drawing.Point(0, 0);
			this.flpProgress.Name = "flpProgress";
			this.flpProgress.Size = new System.Drawing.Size(442, 68);
			this.flpProgress.TabIndex = 0;
			//
			//ProgressForm
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoSize = true;
			this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.ClientSize = new System.Drawing.Size(442, 68);
			this.Controls.Add(this.flpProgress);
			this.DoubleBuffered = true;
			this.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(238));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ProgressForm";
			this.Text = "#{0} - Progress";
			this.TopMost = true;
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
