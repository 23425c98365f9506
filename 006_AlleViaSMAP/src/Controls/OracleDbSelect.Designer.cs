namespace AlleVia.SMAP.Controls
{
	partial class OracleDbSelect
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

	
		internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtSID;
		protected AlleVia.Common.UserInterfaces.Controls.LabelC lblSID;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblSID = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.txtSID = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
			((System.ComponentModel.ISupportInitialize)(this.flexDbs)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			this.SuspendLayout();
						
			//
			//lblServer
			//
			this.lblServer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.langRes1.SetLRSable(this.lblServer, AlleVia.Common.LRSOption.AutoSize);
			this.lblServer.Size = new System.Drawing.Size(43, 16);
			
			//
			//txtServer
			//
			this.txtServer.Border.Class = "TextBoxBorder";
			this.txtServer.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.langRes1.SetLRSable(this.txtServer, AlleVia.Common.LRSOption.SizeOnly);
			
			//
			//btnFill
			//
			this.langRes1.SetLRSable(this.btnFill, AlleVia.Common.LRSOption.AutoSize);
			this.btnFill.Size = new System.Drawing.Size(21, 21);
			
			//
			//lblDbs
			//
			this.lblDbs.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblDbs.Location = new System.Drawing.Point(16, 210);
			this.langRes1.SetLRSable(this.lblDbs, AlleVia.Common.LRSOption.All);
			this.lblDbs.Size = new System.Drawing.Size(46, 16);
			this.lblDbs.TabIndex = 10;
			this.lblDbs.Text = "Schemas";
			
			//
			//flexDbs
			//
			this.flexDbs.Location = new System.Drawing.Point(12, 227);
			this.langRes1.SetLRSable(this.flexDbs, AlleVia.Common.LRSOption.All);
			this.flexDbs.Rows.Count = 10;
			this.flexDbs.Rows.DefaultSize = 20;
			this.flexDbs.Rows.Fixed = 0;
			this.flexDbs.Rows.MinSize = 15;
			this.flexDbs.Size = new System.Drawing.Size(380, 141);
			this.flexDbs.TabIndex = 11;
			
			//
			//tlbMain
			//
			this.langRes1.SetLRSable(this.tlbMain, AlleVia.Common.LRSOption.All);
			this.tlbMain.Size = new System.Drawing.Size(380, 26);
			
			//
			//tbNew
			//
			this.langRes1.SetLRSable(this.tbNew, AlleVia.Common.LRSOption.AutoSize);
			this.tbNew.Text = "New schema";
			
			//
			//tbWorking
			//
			this.langRes1.SetLRSable(this.tbWorking, AlleVia.Common.LRSOption.AutoSize);
			this.tbWorking.Text = "Working schema";
			
			//
			//tbDelete
			//
			this.langRes1.SetLRSable(this.tbDelete, AlleVia.Common.LRSOption.AutoSize);
			this.tbDelete.Text = "Delete schema";
			
			//
			//txtDB
			//
			this.txtDB.Border.Class = "TextBoxBorder";
			this.txtDB.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.langRes1.SetLRSable(this.txtDB, AlleVia.Common.LRSOption.All);
			
			//
			//lblWorkingDB
			//
			this.lblWorkingDB.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.langRes1.SetLRSable(this.lblWorkingDB, AlleVia.Common.LRSOption.All);
			this.lblWorkingDB.Size = new System.Drawing.Size(83, 16);
			this.lblWorkingDB.Text = "Working schema";
			
			//
			//lblUGS
			//
			this.lblUGS.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.langRes1.SetLRSable(this.lblUGS, AlleVia.Common.LRSOption.AutoSize);
			this.lblUGS.Size = new System.Drawing.Size(109, 16);
			
			//
			//brpUGS
			//
			this.langRes1.SetLRSable(this.brpUGS, AlleVia.Common.LRSOption.All);
			this.brpUGS.TabIndex = 7;
			// 
			// langRes1
			// 
			this.langRes1.ControlClass = "OracleDbSelect";
			// 
			// lblSID
			// 
			this.lblSID.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.lblSID.BackColor = System.Drawing.Color.Transparent;
			this.lblSID.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblSID.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblSID.Location = new System.Drawing.Point(16, 167);
			this.langRes1.SetLRSable(this.lblSID, AlleVia.Common.LRSOption.AutoSize);
			this.lblSID.Name = "lblSID";
			this.lblSID.Size = new System.Drawing.Size(24, 16);
			this.lblSID.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblSID.TabIndex = 8;
			this.lblSID.Text = "SID:";
			// 
			// txtSID
			// 
			this.txtSID.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtSID.BackColor = System.Drawing.Color.White;
			this.txtSID.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.txtSID.DisabledBackColor = System.Drawing.Color.White;
			this.txtSID.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.txtSID.ForeColor = System.Drawing.Color.Black;
			this.txtSID.Location = new System.Drawing.Point(12, 183);
			this.langRes1.SetLRSable(this.txtSID, AlleVia.Common.LRSOption.SizeOnly);
			this.txtSID.Name = "txtSID";
			this.txtSID.ReadOnly = true;
			this.txtSID.Size = new System.Drawing.Size(380, 21);
			this.txtSID.TabIndex = 9;
			// 
			// OracleDbSelect
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.Controls.Add(this.lblSID);
			this.Controls.Add(this.txtSID);
			this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.AutoSize);
			this.Name = "OracleDbSelect";
			this.Controls.SetChildIndex(this.txtSID, 0);
			this.Controls.SetChildIndex(this.lblSID, 0);
			this.Controls.SetChildIndex(this.tlbMain, 0);
			this.Controls.SetChildIndex(this.txtDB, 0);
			this.Controls.SetChildIndex(this.lblWorkingDB, 0);
			this.Controls.SetChildIndex(this.lblUGS, 0);
			this.Controls.SetChildIndex(this.brpUGS, 0);
			this.Controls.SetChildIndex(this.flexDbs, 0);
			this.Controls.SetChildIndex(this.lblDbs, 0);
			this.Controls.SetChildIndex(this.btnFill, 0);
			this.Controls.SetChildIndex(this.txtServer, 0);
			this.Controls.SetChildIndex(this.lblServer, 0);
			((System.ComponentModel.ISupportInitialize)(this.flexDbs)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion		

	}
}
