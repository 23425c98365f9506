using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

namespace AlleVia.SMAP.Controls
{
	[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	public partial class NewOracleSchema : System.Windows.Forms.Form
	{
		public const string DB_Pattern = "[^a-zA-Z_0-9 _]";
		//Form overrides dispose to clean up the component list.
		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private System.ComponentModel.IContainer components;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblDBName;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblDBFolder;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnCancel;
		private AlleVia.Common.UserInterfaces.Controls.ButtonC _btnOK;

		internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnOK
		{
			get { return _btnOK; }
			set
			{
				if (_btnOK != null)
				{
					_btnOK.Click -= btnOK_Click;
				}
				_btnOK = value;
				if (_btnOK != null)
				{
					_btnOK.Click += btnOK_Click;
				}
			}
		}

		private AlleVia.Common.UserInterfaces.Controls.TextBoxC _txtDBName;

		internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtDBName
		{
			get { return _txtDBName; }
			set
			{
				if (_txtDBName != null)
				{
					_txtDBName.KeyDown -= txtDBName_KeyDown;
					_txtDBName.TextChanged -= txtDBName_TextChanged;
				}
				_txtDBName = value;
				if (_txtDBName != null)
				{
					_txtDBName.KeyDown += txtDBName_KeyDown;
					_txtDBName.TextChanged += txtDBName_TextChanged;
				}
			}
		}

		private ctrBrowsePath _brpDBFolder;

		internal ctrBrowsePath brpDBFolder
		{
			get { return _brpDBFolder; }
			set
			{
				if (_brpDBFolder != null)
				{
					_brpDBFolder.BrowsePathChanged -= brpDBFolder_BrowsePathChanged;
				}
				_brpDBFolder = value;
				if (_brpDBFolder != null)
				{
					_brpDBFolder.BrowsePathChanged += brpDBFolder_BrowsePathChanged;
				}
			}
		}

		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblAppDBFolder;
		private ctrBrowsePath _brpAppDBFolder;

		internal ctrBrowsePath brpAppDBFolder
		{
			get { return _brpAppDBFolder; }
			set
			{
				if (_brpAppDBFolder != null)
				{
					_brpAppDBFolder.BrowsePathChanged -= brpAppDBFolder_BrowsePathChanged;
				}
				_brpAppDBFolder = value;
				if (_brpAppDBFolder != null)
				{
					_brpAppDBFolder.BrowsePathChanged += brpAppDBFolder_BrowsePathChanged;
				}
			}
		}

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			lblDBName = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			lblDBFolder = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			lblAppDBFolder = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			btnCancel = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
			btnOK = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
			txtDBName = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
			brpAppDBFolder = new ctrBrowsePath();
			brpDBFolder = new ctrBrowsePath();
			this.SuspendLayout();
			//lblDBName
			//
			this.lblDBName.AutoSize = true;
			this.lblDBName.Location = new System.Drawing.Point(8, 16);
			this.lblDBName.Name = "lblDBName";
			this.lblDBName.Size = new System.Drawing.Size(115, 13);
			this.lblDBName.TabIndex = 0;
			this.lblDBName.Text = "#New schema name:";
			//lblDBFolder
			//
			this.lblDBFolder.AutoSize = true;
			this.lblDBFolder.Location = new System.Drawing.Point(8, 64);
			this.lblDBFolder.Name = "lblDBFolder";
			this.lblDBFolder.Size = new System.Drawing.Size(92, 13);
			this.lblDBFolder.TabIndex = 0;
			this.lblDBFolder.Text = "#Database folder:";
			//lblAppDBFolder
			//
			this.lblAppDBFolder.AutoSize = true;
			this.lblAppDBFolder.Location = new System.Drawing.Point(8, 116);
			this.lblAppDBFolder.Name = "lblAppDBFolder";
			this.lblAppDBFolder.Size = new System.Drawing.Size(145, 13);
			this.lblAppDBFolder.TabIndex = 0;
			this.lblAppDBFolder.Text = "#Application database folder:";
			//btnCancel
			//
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(127, 172);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(128, 28);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "#Cancel";
			//btnOK
			//
			this.btnOK.Enabled = false;
			this.btnOK.Location = new System.Drawing.Point(272, 172);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(128, 28);
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "#OK";
			//txtDBName
			//
			txtDBName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDBName.Location = new System.Drawing.Point(8, 32);
			this.txtDBName.Name = "txtDBName";
			this.txtDBName.Size = new System.Drawing.Size(394, 20);
			this.txtDBName.TabIndex = 0;
			//brpAppDBFolder
			//
			this.brpAppDBFolder.BrowseStyle = ctrBrowsePath.browseStyle.bpPath;
			this.brpAppDBFolder.Location = new System.Drawing.Point(8, 132);
			this.brpAppDBFolder.Name = "brpAppDBFolder";
			this.brpAppDBFolder.Size = new System.Drawing.Size(394, 24);
			this.brpAppDBFolder.strStartPath = null;
			this.brpAppDBFolder.TabIndex = 2;
			//brpDBFolder
			//
			this.brpDBFolder.BrowseStyle = ctrBrowsePath.browseStyle.bpPath;
			this.brpDBFolder.Location = new System.Drawing.Point(8, 80);
			this.brpDBFolder.Name = "brpDBFolder";
			this.brpDBFolder.Size = new System.Drawing.Size(394, 24);
			this.brpDBFolder.strStartPath = null;
			this.brpDBFolder.TabIndex = 1;
			//NewOracleSchema
			//
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.ClientSize = new System.Drawing.Size(412, 207);
			this.Controls.Add(this.brpAppDBFolder);
			this.Controls.Add(this.brpDBFolder);
			this.Controls.Add(this.txtDBName);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.lblAppDBFolder);
			this.Controls.Add(this.lblDBFolder);
			this.Controls.Add(this.lblDBName);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)0));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "NewOracleSchema";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "#NewOracleSchema";
			this.TopMost = true;
			this.ResumeLayout(false);
			this.PerformLayout();

		}
	}
}
