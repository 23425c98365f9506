/*
 * A Windows Forms control pairing a text box with a browse button that opens the standard folder
 * picker. The box text is the folder path: Folder reads it trimmed and writes it unchanged. Every
 * change to the text, whether typed, set or picked, raises PathChanged. AllowNewFolder is read
 * each time Browse runs, and AllowEdit sets the box's ReadOnly flag directly.
 */
namespace AlleVia.Common.UserInterfaces.Primitives {
	using System;
	using System.Windows.Forms;
	using System.ComponentModel;
	using DevComponents.DotNetBar;

	/// <summary>
	/// Folder browser control
	/// </summary>
	public class FolderBrowser : System.Windows.Forms.UserControl {

		#region Union vars
		/// <summary>
		/// Standard dispose
		/// </summary>
		private System.ComponentModel.IContainer components;
		private ButtonX btnBrowse;
		private DevComponents.DotNetBar.Controls.TextBoxX txtFolder;
		#endregion




		#region Vars

		/// <summary>
		/// Folder path
		/// </summary>
		public string Folder {
			get { return txtFolder.Text.Trim(); }
			set { txtFolder.Text = value; }
		}

		/// <summary>
		/// Allow new folder creation
		/// </summary>
		public bool AllowNewFolder {
			get { return _allowNewFolder; }
			set { _allowNewFolder = value; }
		}
		private bool _allowNewFolder = true;

		/// <summary>
		/// Allow edit flag
		/// </summary>
		public bool AllowEdit {
			get { return _allowEdit; }
			// The text box becomes read-only whenever editing is disallowed.
			set { _allowEdit = value; txtFolder.ReadOnly = !_allowEdit; }
		}
		private bool _allowEdit = true;
		#endregion




		#region Constructor
		/// <summary>
		/// Constructor
		/// </summary>
		public FolderBrowser() {
			this.InitializeComponent();
		}
		#endregion




		#region Events
		/// <summary>
		/// File or patn changed
		/// </summary>
		public event EventHandler PathChanged;
		#endregion




		#region Event handlers
		/// <summary>
		/// Choose folder
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnBrowse_Click(object sender, EventArgs e) {
			Browse();
		}

		/// <summary>
		/// Text changed
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void txtFolder_TextChanged(object sender, EventArgs e) {
			// Fires for any text change, including the one Browse makes after a confirmed pick.
			if (PathChanged != null) {
				PathChanged(this, new EventArgs());
			}
		}
		#endregion




		#region Public methods
		/// <summary>
		/// Browse folder dialog
		/// </summary>
		public void Browse() {
			// A new dialog is created on every call and seeded with the trimmed box text, so it
			// opens at the typed folder.
			FolderBrowserDialog fbd = new FolderBrowserDialog();
			fbd.ShowNewFolderButton = _allowNewFolder;
			fbd.SelectedPath = txtFolder.Text.Trim();

			// The box changes only on OK; cancelling leaves the text as it was and raises no
			// event.
			if (fbd.ShowDialog(this) == DialogResult.OK) {
				txtFolder.Text = fbd.SelectedPath;
			}
		}
		#endregion




		#region Private vars
		#endregion




		#region Layout
		/// <summary>
		/// Resize
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void FolderBrowser_Paint(object sender, PaintEventArgs e) {
			//resize - the browse button
			this.btnBrowse.Height = this.txtFolder.Height;
			// On each paint the button becomes a square as tall as the text box at the right edge,
			// and the box fills the rest of the width.
			this.btnBrowse.Width = this.btnBrowse.Height;
			this.btnBrowse.Left = this.Width - this.btnBrowse.Width;
			this.txtFolder.Width = this.btnBrowse.Left;
		}
		#endregion




		#region Disposable
		/// <summary>
		/// Dispose
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing) {
			if (disposing) {
				if (components != null) components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion




		#region Component designer
		private void InitializeComponent() {
			this.btnBrowse = new DevComponents.DotNetBar.ButtonX();
			this.txtFolder = new DevComponents.DotNetBar.Controls.TextBoxX();
			this.SuspendLayout();
			// 
			// btnBrowse
			// 
			this.btnBrowse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnBrowse.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnBrowse.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnBrowse.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 238);
			this.btnBrowse.Location = new System.Drawing.Point(269, 0);
			this.btnBrowse.Name = "btnBrowse";
			this.btnBrowse.Size = new System.Drawing.Size(20, 20);
			this.btnBrowse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.btnBrowse.TabIndex = 3;
			this.btnBrowse.Text = "..";
			this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
			// 
			// txtFolder
			// 
			this.txtFolder.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.txtFolder.Border.Class = "TextBoxBorder";
			this.txtFolder.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.txtFolder.Location = new System.Drawing.Point(0, 0);
			this.txtFolder.Name = "txtFolder";
			this.txtFolder.Size = new System.Drawing.Size(269, 20);
			this.txtFolder.TabIndex = 2;
			this.txtFolder.TextChanged += new System.EventHandler(this.txtFolder_TextChanged);
			// 
			// FolderBrowser
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.Controls.Add(this.btnBrowse);
			this.Controls.Add(this.txtFolder);
			this.Name = "FolderBrowser";
			this.Size = new System.Drawing.Size(291, 22);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.FolderBrowser_Paint);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
