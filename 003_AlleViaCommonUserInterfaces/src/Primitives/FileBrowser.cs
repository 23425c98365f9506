/*
 * A Windows Forms control pairing a text box with a browse button that opens an open or save file
 * dialog, chosen by BrowseMode, and shows the chosen path or paths in the box. The selected names
 * live in two places: the _filenames array and the box text. The box's ReadOnly flag records which
 * one is authoritative: editable means one typed or chosen name, read-only means a joined display
 * of several names. Browse, the Filename and Filenames setters all update both places and then
 * call SetTooltip, which shows a balloon listing the names only when more than one is stored.
 * Every change to the box text raises FilenameChanged.
 */
namespace AlleVia.Common.UserInterfaces.Primitives {
	using System;
	using System.Windows.Forms;
	using System.ComponentModel;
	using System.Linq;
	using DevComponents.DotNetBar;
	using System.IO;
	using AlleVia.Common;
	 

	/// <summary>
	/// File browser control
	/// </summary>
	public class FileBrowser : System.Windows.Forms.UserControl {

		#region Enum
		/// <summary>
		/// Browser mode
		/// </summary>
		public enum BrowserMode {
			/// <summary>
			/// Standard open mode with predefined flags
			/// </summary>
			Open,
			/// <summary>
			/// Open with custom flags
			/// </summary>
			OpenCustomFlags,
			/// <summary>
			/// Open with multiselect
			/// </summary>
			OpenMultiselect,
			/// <summary>
			/// Standard save file mode
			/// </summary>
			Save,
			/// <summary>
			/// Save file with custom flags
			/// </summary>
			SaveCustomFlags
		}

		#endregion




		#region Events

		/// <summary>
		/// Filename change event
		/// </summary>
		public event EventHandler FilenameChanged;

		#endregion




		#region Union vars
			/// <summary>
			/// Standard dispose
			/// </summary>
			private System.ComponentModel.IContainer components;
			private DevComponents.DotNetBar.Controls.TextBoxX txtFilename;
			private DevComponents.DotNetBar.ButtonX btnBrowse;
			private System.Windows.Forms.OpenFileDialog openFileDialog;
			private System.Windows.Forms.SaveFileDialog saveFileDialog;
			private DevComponents.DotNetBar.BalloonTip ballToolTip;
			/// <summary>
			/// Defaults to multiselect open, so a fresh control lets the user pick several files.
			/// </summary>
			private FileBrowser.BrowserMode _browseMode = FileBrowser.BrowserMode.OpenMultiselect;
			/// <summary>
			/// Character cap for the joined display of several names passed to GetMultiselectNames.
			/// </summary>
			private readonly int MAX_SIZE_TO_DISPLAY = 2048;
		#endregion




			/// <summary>
		/// Browser mode
		/// </summary>
		public BrowserMode BrowseMode {
			get { return _browseMode; }
			set { _browseMode = value; }
		}

		/// <summary>
		/// Filename(s)
		/// </summary>
		public string Filename {
			get {
				// Outside multiselect mode the trimmed box text is the name.
				if (_browseMode != BrowserMode.OpenMultiselect) {
					return GetBoxFilename();
				} else {
					// With several stored names the box holds a joined display rather than a path,
					// so the first stored name is returned; with one or none the box text is used.
					if (_filenames != null && _filenames.Length > 1) {
						return _filenames[0];
					} else {
						return GetBoxFilename();
					}
				}
			}
			set {
				// The stored list becomes this single name before the text is set, since setting
				// the text raises FilenameChanged.
				_filenames = new string[] { value };
				txtFilename.Text = value;
				txtFilename.ReadOnly = false;
				SetTooltip();
			}
		}
		/// <summary>
		/// Filenames
		/// </summary>
		public string[] Filenames {
			get {
				// An editable box always means a single name, so its trimmed text is returned,
				// even when it is empty.
				if (txtFilename.ReadOnly == false) {
					return new string[] { GetBoxFilename() };
				} else {
					if (_filenames != null && _filenames.Length > 1) {
						return _filenames;
					}
					// Read-only box with at most one stored name: prefer non-empty box text,
					// otherwise fall back to the stored array, which may be empty.
					if (GetBoxFilename().Length > 0) {
						return new string[] { GetBoxFilename() };
					} else {
						return _filenames;
					}
				}
			}
			set {
				_filenames = value;

				if (value.Length == 1) {
					txtFilename.Text = value[0];
					txtFilename.ReadOnly = false;
				} else {
					// Several names are shown joined and read-only, since an edited display list
					// cannot map back to paths. No names leave an empty box the user can type in.
					txtFilename.Text = GetMultiselectNames(value, MAX_SIZE_TO_DISPLAY);
					// Example: two names give ReadOnly true; an empty array gives an empty,
					// editable box.
					txtFilename.ReadOnly = value.Length > 1;
				}
				SetTooltip();
			}
		}
		/// <summary>
		/// File filter
		/// </summary>
		public string Filter {
			get { return _filter; }
			set { _filter = value; }
		}
		/// <summary>
		/// Default extension
		/// </summary>
		public string DefaultExt {
			get { return _ext; }
			set { _ext = value; }
		}
		/// <summary>
		/// Read only flag
		/// </summary>
		public bool Readonly {
			get { return txtFilename.ReadOnly; }
			set { txtFilename.ReadOnly = value; }
		}



		/// <summary>
		/// Filter and default extension are copied onto the dialog on each Browse call.
		/// </summary>
		private string _filter						= string.Empty;
		private string _ext							= string.Empty;

		/// <summary>
		/// Names from the last multiselect result or setter; read by Filename, Filenames,
		/// SetTooltip and Browse.
		/// </summary>
		private string[] _filenames					= new string[] { };

		#region Constructor
		/// <summary>
		/// Constructor
		/// </summary>
		public FileBrowser() {
			this.InitializeComponent();

			// Runs after the field initializers, so the custom-mode defaults become: check file
			// and path existence, prompt before overwrite, read-only box unchecked.
			_checkFileExist = _checkPathExist = _overwritePrompt = true;
			_readonlyChecked = false;
		}

		#endregion




		#region Event handlers
		private void btnBrowse_Click(object sender, EventArgs e) {
			Browse();
		}

		private void txtFilename_TextChanged(object sender, EventArgs e) {
			// Fires for every text change, including those made by Browse and the property
			// setters.
			if (FilenameChanged != null) {
				FilenameChanged(this, new EventArgs());
			}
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




		#region Layout

		/// <summary>
		/// Resize
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void FileBrowser_SizeChanged(object sender, EventArgs e) {
			// Keeps the balloon as wide as the text box, but only while it is shown for several
			// names.
			if (ballToolTip.Enabled) {
				ballToolTip.MinimumBalloonWidth = ballToolTip.DefaultBalloonWidth = txtFilename.Width;
			}
		}
		#endregion




		#region Custom check flags
		/// <summary>
		/// Custom check flags
		/// </summary>
		/// <param name="checkFileExist"></param>
		/// <param name="checkPathExist"></param>
		/// <param name="readonlyChecked"></param>
		/// <param name="overwritePrompt"></param>
		public void SetCustomCheckFlags(bool checkFileExist, bool checkPathExist, bool readonlyChecked, bool overwritePrompt) {
			// These values are used only in the OpenCustomFlags, OpenMultiselect and
			// SaveCustomFlags modes; Open and Save use fixed values.
			_checkFileExist = checkFileExist;
			_checkPathExist = checkPathExist;
			_readonlyChecked = readonlyChecked;
			_overwritePrompt = overwritePrompt;
		}

		private bool _checkFileExist				= false;
		private bool _checkPathExist				= false;
		private bool _readonlyChecked				= false;
		private bool _overwritePrompt				= false;

		#endregion




		#region Public methods
		/// <summary>
		/// Check file
		/// </summary>
		/// <returns></returns>
		public bool FileExist() {
			return System.IO.File.Exists(GetBoxFilename());
		}

		/// <summary>
		/// Check folder
		/// </summary>
		/// <returns></returns>
		public bool FolderExist() {
			// Checks the folder part of the box text; a path that cannot be parsed gives an empty
			// string, which does not exist.
			return System.IO.Directory.Exists(GetBoxDirectoryName());
		}

		/// <summary>
		/// Browse file dialog
		/// </summary>
		public void Browse() {
			switch (_browseMode) {
				case BrowserMode.Open:
				case BrowserMode.OpenCustomFlags:
				case BrowserMode.OpenMultiselect:
					//Open file
					OpenFileDialog ofd = this.openFileDialog;
					ofd.Filter = _filter;
					ofd.DefaultExt = _ext;
					// Open mode forces existence checks on and the read-only box off; the other
					// open modes take the stored custom flags.
					ofd.Multiselect = (_browseMode == BrowserMode.OpenMultiselect);
					ofd.CheckFileExists = (_browseMode == BrowserMode.Open) ? true : _checkFileExist;
					ofd.CheckPathExists = (_browseMode == BrowserMode.Open) ? true : _checkPathExist;
					ofd.ReadOnlyChecked = (_browseMode == BrowserMode.Open) ? false : _readonlyChecked;


					//Determinate path
					if (Directory.Exists(GetBoxFilename())) {
						ofd.InitialDirectory = GetBoxFilename();
					} else if (File.Exists(GetBoxFilename())) {
						ofd.InitialDirectory = GetBoxDirectoryName();

						ofd.FileName = GetBoxFilePathFilename();
					} else if (File.Exists(GetMultiFilename())) {
						ofd.InitialDirectory = GetMultiDirectoryName();

						ofd.FileName = GetMultiFilename();
					} else if (!string.IsNullOrEmpty(ofd.FileName) && ofd.FileNames.Length == 1) {
						ofd.InitialDirectory = System.IO.Path.GetDirectoryName(ofd.FileName);
						ofd.FileName = System.IO.Path.GetFileName(ofd.FileName);
					}


					if (ofd.ShowDialog(this) == DialogResult.OK) {
						// In Open and OpenMultiselect the dialog result replaces the stored names.
						// Example: picking three files stores all three, shows them joined and
						// makes the box read-only.
						if (_browseMode == BrowserMode.Open || _browseMode == BrowserMode.OpenMultiselect) {
							this._filenames = ofd.FileNames;
							if (_browseMode == BrowserMode.Open || ofd.FileNames.Length == 1) {
								txtFilename.Text = ofd.FileName;
							} else {
								txtFilename.Text = GetMultiselectNames(ofd.FileNames, MAX_SIZE_TO_DISPLAY);
							}
							txtFilename.ReadOnly = (ofd.FileNames.Length > 1);

						} else {
							// OpenCustomFlags sets only the box text and leaves the stored names
							// and ReadOnly as they were.
							txtFilename.Text = ofd.FileName;
						}
					}


					break;
				case BrowserMode.Save:
				case BrowserMode.SaveCustomFlags:
					//Save file
					SaveFileDialog sfd = this.saveFileDialog;
					sfd.Filter = _filter;
					sfd.DefaultExt = _ext;
					// Save mode fixes the checks: no file-existence check, path must exist,
					// overwrite prompt on; SaveCustomFlags uses the stored flags.
					sfd.CheckFileExists = (_browseMode == BrowserMode.Save) ? false : _checkFileExist;
					sfd.CheckPathExists = (_browseMode == BrowserMode.Save) ? true : _checkPathExist;
					sfd.OverwritePrompt = (_browseMode == BrowserMode.Save) ? true : _overwritePrompt;
					sfd.AddExtension = true;


					//Determinate path
					if (!string.IsNullOrEmpty(sfd.FileName)) {
						sfd.InitialDirectory = System.IO.Path.GetDirectoryName(sfd.FileName);
						sfd.FileName = System.IO.Path.GetFileName(sfd.FileName);
					}


					if (sfd.ShowDialog(this) == DialogResult.OK) {
						txtFilename.Text = sfd.FileName;
					}
					break;
			}

			// Runs whether or not the dialog was confirmed, so the balloon always reflects the
			// current stored names.
			SetTooltip();
		}

		#endregion




		#region Private methods

		private void SetTooltip() {
			//Multiselect
			if (_filenames != null && _filenames.Length > 1) {
				ballToolTip.Enabled = true;

				ballToolTip.SetBalloonCaption(
					txtFilename,
					Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "FileBrowser.SelectedFilesTooltip", "#Selected files:"]
				);

				ballToolTip.SetBalloonText(
					txtFilename,
					GetBoxFilename()
				);

				ballToolTip.MinimumBalloonWidth = ballToolTip.DefaultBalloonWidth = txtFilename.Width;
			} else {
				ballToolTip.Enabled = false;
			}
		}

		/// <summary>
		/// Any exception from the Path call results in an empty string rather than propagating.
		/// </summary>
		private string GetBoxDirectoryName() {
			try {
				string path = System.IO.Path.GetDirectoryName(GetBoxFilename());
				return path;
			} catch {
			}
			return string.Empty;
		}

		private string GetBoxFilePathFilename() {
			try {
				string path = System.IO.Path.GetFileName(GetBoxFilename());
				return path;
			} catch {
			}
			return string.Empty;
		}

		private string GetBoxFilename() {
			return this.txtFilename.Text.Trim();
		}

		/// <summary>
		/// Empty string when no names are stored, so File.Exists in Browse simply fails for that
		/// case.
		/// </summary>
		private string GetMultiFilename() {
			if (_filenames == null || _filenames.Any() == false) {
				return string.Empty;
			} else {
				return _filenames.First();
			}
		}

		private string GetMultiDirectoryName() {
			try {
				string path = System.IO.Path.GetDirectoryName(GetMultiFilename());
				return path;
			} catch {
			}
			return string.Empty;
		}

		/// <summary>
		/// Get filenames from stirng array split with space
		/// </summary>
		/// <param name="filenames"></param>
		/// <param name="maxLength"></param>
		/// <returns></returns>
		public static string GetMultiselectNames(string[] filenames, int maxLength) {
			string mfns = string.Empty;
			// Each file name without its folder is added as a space and the quoted name. Example:
			// "C:\a\x.txt" and "C:\b\y.txt" build ' "x.txt" "y.txt"', and the leading space is
			// stripped on return.
			for (int i = 0; i < filenames.Length; i++) {
				string str = string.Format(" \"{0}\"", System.IO.Path.GetFileName(filenames[i]));

				// Once the next name would exceed maxLength, "..." is appended and the loop stops,
				// so the result can run up to three characters past the limit.
				if ((mfns + str).Length <= maxLength) {
					mfns += str;
				} else {
					mfns += "...";
					break;
				}
			}
			// An empty input array returns an empty string.
			return mfns.Length > 0 ? mfns.Substring(1) : mfns;
		}
		#endregion




		/// <summary>
		/// Resize
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void FileBrowser_Paint(object sender, PaintEventArgs e) {
			//resize - the browse button
			this.btnBrowse.Height = this.txtFilename.Height;
			// On each paint the button becomes a square as tall as the text box, placed on the
			// right edge, and the text box fills the width to its left.
			this.btnBrowse.Width = this.btnBrowse.Height;
			this.btnBrowse.Left = this.Width - this.btnBrowse.Width;
			this.txtFilename.Width = this.btnBrowse.Left;
		}




		#region Component designer
		private void InitializeComponent() {
			this.txtFilename = new DevComponents.DotNetBar.Controls.TextBoxX();
			this.btnBrowse = new DevComponents.DotNetBar.ButtonX();
			this.openFileDialog = new System.Windows.Forms.OpenFileDialog();
			this.saveFileDialog = new System.Windows.Forms.SaveFileDialog();
			this.ballToolTip = new DevComponents.DotNetBar.BalloonTip();
			this.SuspendLayout();
			// 
			// txtFilename
			// 
			this.txtFilename.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.txtFilename.Border.Class = "TextBoxBorder";
			this.txtFilename.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.txtFilename.Location = new System.Drawing.Point(0, 0);
			this.txtFilename.Name = "txtFilename";
			this.txtFilename.Size = new System.Drawing.Size(223, 20);
			this.txtFilename.TabIndex = 0;
			this.txtFilename.TextChanged += new System.EventHandler(this.txtFilename_TextChanged);
			// 
			// btnBrowse
			// 
			this.btnBrowse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnBrowse.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnBrowse.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnBrowse.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 238);
			this.btnBrowse.Location = new System.Drawing.Point(223, 0);
			this.btnBrowse.Name = "btnBrowse";
			this.btnBrowse.Size = new System.Drawing.Size(20, 20);
			this.btnBrowse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.btnBrowse.TabIndex = 1;
			this.btnBrowse.Text = "..";
			this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
			// 
			// openFileDialog
			// 
			this.openFileDialog.RestoreDirectory = true;
			// 
			// saveFileDialog
			// 
			this.saveFileDialog.RestoreDirectory = true;
			// 
			// ballToolTip
			// 
			this.ballToolTip.AlertAnimation = DevComponents.DotNetBar.eAlertAnimation.TopToBottom;
			this.ballToolTip.AutoCloseTimeOut = 0;
			this.ballToolTip.ShowCloseButton = false;
			this.ballToolTip.Style = DevComponents.DotNetBar.eBallonStyle.Office2007Alert;
			// 
			// FileBrowser
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.Controls.Add(this.btnBrowse);
			this.Controls.Add(this.txtFilename);
			this.Name = "FileBrowser";
			this.Size = new System.Drawing.Size(245, 20);
			this.SizeChanged += new System.EventHandler(this.FileBrowser_SizeChanged);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.FileBrowser_Paint);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
