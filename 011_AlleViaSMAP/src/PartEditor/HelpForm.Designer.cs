namespace AlleVia.SMAP.PartEditor
{
	partial class HelpForm
	{

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try
			{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
		this.pbox = new System.Windows.Forms.PictureBox();
		this.RibbonMainC1 = new AlleVia.Common.UserInterfaces.Controls.RibbonMainC();
		((System.ComponentModel.ISupportInitialize)(this.pbox)).BeginInit();
		this.SuspendLayout();
		//
		//pbox
		//
		this.pbox.Location = new System.Drawing.Point(5, 27);
		this.pbox.Name = "pbox";
		this.pbox.Size = new System.Drawing.Size(350, 229);
		this.pbox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
		this.pbox.TabIndex = 0;
		this.pbox.TabStop = false;
		//
		//RibbonMainC1
		//
		this.RibbonMainC1.AutoExpand = false;
		this.RibbonMainC1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.RibbonMainC1.CanCustomize = false;
		this.RibbonMainC1.CaptionVisible = true;
		this.RibbonMainC1.Dock = System.Windows.Forms.DockStyle.Top;
		this.RibbonMainC1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)(238));
		this.RibbonMainC1.KeyTipsFont = new System.Drawing.Font("Tahoma", 7F);
		this.RibbonMainC1.Location = new System.Drawing.Point(5, 1);
		this.RibbonMainC1.Name = "RibbonMainC1";
		this.RibbonMainC1.Padding = new System.Windows.Forms.Padding(0, 0, 0, 3);
		this.RibbonMainC1.Size = new System.Drawing.Size(350, 26);
		this.RibbonMainC1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010;
		this.RibbonMainC1.SystemText.MaximizeRibbonText = "&Maximize the Ribbon";
		this.RibbonMainC1.SystemText.MinimizeRibbonText = "Mi&nimize the Ribbon";
		this.RibbonMainC1.SystemText.QatAddItemText = "&Add to Quick Access Toolbar";
		this.RibbonMainC1.SystemText.QatCustomizeMenuLabel = "<b>Customize Quick Access Toolbar</b>";
		this.RibbonMainC1.SystemText.QatCustomizeText = "&Customize Quick Access Toolbar...";
		this.RibbonMainC1.SystemText.QatDialogAddButton = "&Add >>";
		this.RibbonMainC1.SystemText.QatDialogCancelButton = "Cancel";
		this.RibbonMainC1.SystemText.QatDialogCaption = "Customize Quick Access Toolbar";
		this.RibbonMainC1.SystemText.QatDialogCategoriesLabel = "&Choose commands from:";
		this.RibbonMainC1.SystemText.QatDialogOkButton = "OK";
		this.RibbonMainC1.SystemText.QatDialogPlacementCheckbox = "&Place Quick Access Toolbar below the Ribbon";
		this.RibbonMainC1.SystemText.QatDialogRemoveButton = "&Remove";
		this.RibbonMainC1.SystemText.QatPlaceAboveRibbonText = "&Place Quick Access Toolbar above the Ribbon";
		this.RibbonMainC1.SystemText.QatPlaceBelowRibbonText = "&Place Quick Access Toolbar below the Ribbon";
		this.RibbonMainC1.SystemText.QatRemoveItemText = "&Remove from Quick Access Toolbar";
		this.RibbonMainC1.TabGroupHeight = 14;
		this.RibbonMainC1.TabIndex = 15;
		this.RibbonMainC1.Text = "@ribbonMainC1";
		//
		//HelpForm
		//
		this.AutoScaleDimensions = new System.Drawing.SizeF(96.0F, 96.0F);
		this.ClientSize = new System.Drawing.Size(360, 261);
		this.Controls.Add(this.pbox);
		this.Controls.Add(this.RibbonMainC1);
		this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
		this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
		this.FormType = Common.UserInterfaces.Controls.FormC.eFormType.ToolForm;
		this.MaximizeBox = false;
		this.Name = "HelpForm";
		this.ShowIcon = false;
		this.Text = "Info";
		((System.ComponentModel.ISupportInitialize)(this.pbox)).EndInit();
		this.ResumeLayout(false);
		this.PerformLayout();

		}
		internal System.Windows.Forms.PictureBox pbox;
		internal Common.UserInterfaces.Controls.RibbonMainC RibbonMainC1;
		#endregion
	}
}
