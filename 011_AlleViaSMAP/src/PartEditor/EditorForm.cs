/*
 * Hosts the Part Editor pages in one tab control and acts as an I_EditControl itself, so an
 * EditReport assigned through Report drives it. SetMode rebuilds the page list from the part type
 * bits and enables the buttons by edit mode. Each page switch calls er.Switch with the page name
 * and uses its result to enable Info. OK first calls Switch with an empty name, then er.Validate,
 * and closes only when that passes. Report must be set before OK, Info or LoadData, which use er
 * without a null check.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.PartEditor
{
	/// <summary>
	/// The Part Editor's dialog: one page per edit panel (header, characteristics, file properties, fastener,
	/// piping, frame). It is itself an edit control of the report, so the report sets its mode and part type.
	/// OK saves the open page's panels, validates the report and closes with OK.
	/// </summary>
	public class EditorForm : FormC, I_EditControl
	{
		internal TabControl tabMain;
		/// <summary>
		/// The pages stay in these fields while they are out of tabMain, so SetMode can clear and
		/// re-add them.
		/// </summary>
		internal TabPage tabHeader, tabChars, tabFileProps, tabBC, tabPiping, tabFrame;
		public StreamHeaderEdit ctrEditHeader;
		public EditCharGrid fxgChars;
		public EditFilePropGrid fxgFileProps;
		public BCEdit ctrBC;
		public PipingEdit ctrPiping;
		public FrameDesignEdit ctrFrameDesign;
		public CheckBoxC chkCheckVersion;
		internal ButtonC btnOK, btnCancel, btnInfo, btnAddChar, btnDelChar, btnAddProp, btnDelProp;
		/// <summary>
		/// One help window for the form's lifetime, reused by every OnLoadHelp call.
		/// </summary>
		private readonly HelpForm frmHelp = new HelpForm();
		private EditReport er;

		public EditorForm()
		{
			InitializeComponent();
			if (!DesignMode)
				Initialize(LocalLRS.CreateILRSx(), BaseSettings.SettingsManagerRoaming, Settings.CreateHelpSettings("PartEditor", null));
			tabMain.SelectedIndexChanged += (s, e) => OnPageSwitch();
			btnOK.Click += btnOK_Click;
			// er is not checked here because Info starts disabled, and only OnPageSwitch enables
			// it, which needs er set.
			btnInfo.Click += (s, e) => er.ShowInfo(tabMain.SelectedTab.Name);
			btnAddChar.Click += (s, e) => fxgChars.AddChar();
			btnDelChar.Click += (s, e) => fxgChars.DelChar();
			btnAddProp.Click += (s, e) => fxgFileProps.AddCustom();
			btnDelProp.Click += (s, e) => fxgFileProps.DelCustom();
			// A panel raising WantFocus brings its own page to the front.
			ctrEditHeader.WantFocus += () => tabMain.SelectedTab = tabHeader;
			fxgChars.WantFocus += () => tabMain.SelectedTab = tabChars;
			fxgFileProps.WantFocus += () => tabMain.SelectedTab = tabFileProps;
			ctrBC.WantFocus += () => tabMain.SelectedTab = tabBC;
			ctrPiping.WantFocus += () => tabMain.SelectedTab = tabPiping;
		}

		private void InitializeComponent()
		{
			tabMain = new TabControl { Name = "tabMain", Dock = DockStyle.Fill };
			tabHeader = new TabPage("Header") { Name = "tabHeader" };
			tabChars = new TabPage("Characteristics") { Name = "tabChars" };
			tabFileProps = new TabPage("File properties") { Name = "tabFileProps" };
			tabBC = new TabPage("Fastener") { Name = "tabBC" };
			tabPiping = new TabPage("Piping") { Name = "tabPiping" };
			tabFrame = new TabPage("Frame") { Name = "tabFrame" };
			ctrEditHeader = new StreamHeaderEdit { Name = "ctrEditHeader", Dock = DockStyle.Fill };
			fxgChars = new EditCharGrid { Name = "fxgChars", Dock = DockStyle.Fill };
			fxgFileProps = new EditFilePropGrid { Name = "fxgFileProps", Dock = DockStyle.Fill };
			ctrBC = new BCEdit { Name = "ctrBC", Dock = DockStyle.Fill };
			ctrPiping = new PipingEdit { Name = "ctrPiping", Dock = DockStyle.Fill };
			ctrFrameDesign = new FrameDesignEdit { Name = "ctrFrameDesign", Dock = DockStyle.Fill };
			chkCheckVersion = new CheckBoxC { Name = "chkCheckVersion", Text = "Check version", Checked = true, Location = new Point(8, 12), Size = new Size(160, 20) };
			btnInfo = new ButtonC { Name = "btnInfo", Text = "Info", Enabled = false, Anchor = AnchorStyles.Top | AnchorStyles.Right, Location = new Point(272, 8), Size = new Size(75, 25) };
			btnOK = new ButtonC { Name = "btnOK", Text = "OK", Anchor = AnchorStyles.Top | AnchorStyles.Right, Location = new Point(352, 8), Size = new Size(75, 25) };
			btnCancel = new ButtonC { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Anchor = AnchorStyles.Top | AnchorStyles.Right, Location = new Point(432, 8), Size = new Size(75, 25) };
			btnAddChar = new ButtonC { Name = "btnAddChar", Text = "Add" };
			btnDelChar = new ButtonC { Name = "btnDelChar", Text = "Delete" };
			btnAddProp = new ButtonC { Name = "btnAddProp", Text = "Add" };
			btnDelProp = new ButtonC { Name = "btnDelProp", Text = "Delete" };
			var pnlButtons = new Panel { Name = "pnlButtons", Dock = DockStyle.Bottom, Size = new Size(516, 40) };
			pnlButtons.Controls.AddRange(new Control[] { chkCheckVersion, btnInfo, btnOK, btnCancel });
			tabHeader.Controls.Add(ctrEditHeader);
			tabChars.Controls.Add(fxgChars);
			tabChars.Controls.Add(ButtonRow(btnAddChar, btnDelChar));
			tabFileProps.Controls.Add(fxgFileProps);
			tabFileProps.Controls.Add(ButtonRow(btnAddProp, btnDelProp));
			tabBC.Controls.Add(ctrBC);
			tabPiping.Controls.Add(ctrPiping);
			tabFrame.Controls.Add(ctrFrameDesign);
			tabMain.TabPages.AddRange(new[] { tabHeader, tabChars, tabFileProps, tabBC, tabPiping, tabFrame });
			Controls.Add(tabMain);
			Controls.Add(pnlButtons);
			AcceptButton = btnOK;
			CancelButton = btnCancel;
			ClientSize = new Size(516, 470);
			MinimumSize = new Size(420, 380);
			Name = "EditorForm";
			Text = "Part Editor";
			StartPosition = FormStartPosition.CenterScreen;
		}

		private static Panel ButtonRow(ButtonC add, ButtonC del)
		{
			var p = new Panel { Dock = DockStyle.Bottom, Height = 34 };
			// Add sits at x 4 and Delete at x 84: each is 75 wide with a 5 pixel gap.
			add.SetBounds(4, 4, 75, 25);
			del.SetBounds(84, 4, 75, 25);
			p.Controls.Add(add);
			p.Controls.Add(del);
			return p;
		}

		private void OnPageSwitch()
		{
			// Skips page switches before a report is set, and skips them when no page is selected.
			if (er != null && tabMain.SelectedTab != null)
				btnInfo.Enabled = er.Switch(tabMain.SelectedTab.Name);
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// The panels of the open page give back their data before the report is checked.
			er.Switch("");
			// On failure DialogResult stays unset, so the dialog remains open.
			if (!er.Validate())
				return;
			DialogResult = DialogResult.OK;
		}

		/// <summary>Shows the help picture of a part type; an update only refreshes a help window already open.</summary>
		public void OnLoadHelp(string partType, string picName, bool bUpdateOnly, string desc)
		{
			// An update with the window hidden does nothing; otherwise the picture is loaded and
			// the window is shown, owned by this form.
			if (bUpdateOnly && !frmHelp.Visible)
				return;
			frmHelp.LoadPicture(partType, picName, desc);
			if (!frmHelp.Visible)
				frmHelp.Show(this);
		}

		#region I_EditControl
		public EditReport Report
		{
			get { return er; }
			set { er = value; }
		}

		public void SetMode(EDIT_MODE em, PART_TYPE pt)
		{
			// Only the pages of the panels the part type brings are shown.
			tabMain.TabPages.Clear();
			if ((pt & PART_TYPE.SMAP) == PART_TYPE.SMAP)
				tabMain.TabPages.AddRange(new[] { tabHeader, tabChars });
			tabMain.TabPages.Add(tabFileProps);
			if ((pt & PART_TYPE.FASTENER_SYSTEM) == PART_TYPE.FASTENER_SYSTEM)
				tabMain.TabPages.Add(tabBC);
			if ((pt & PART_TYPE.PIPING) == PART_TYPE.PIPING)
				tabMain.TabPages.Add(tabPiping);
			if ((pt & PART_TYPE.FRAME_PROFILE) == PART_TYPE.FRAME_PROFILE)
				tabMain.TabPages.Add(tabFrame);
			tabMain.SelectedIndex = 0;
			// These tests rely on the numeric order of the EDIT_MODE values.
			btnOK.Enabled = em > EDIT_MODE.EDIT_NONE;
			btnAddChar.Enabled = btnDelChar.Enabled = em >= EDIT_MODE.PM_MODULE;
			btnAddProp.Enabled = btnDelProp.Enabled = em >= EDIT_MODE.EM_EDIT;
		}

		public bool Validate(PART_TYPE pt, LogMan lm)
		{
			return true;
		}

		public void UpdateView()
		{
		}

		public void LoadData()
		{
			// Needs Report set; the title shows the file name of the report's path.
			Text = "Part Editor - " + FileServer.GetFileName(er.strFilePath);
		}

		public void SaveData()
		{
		}

		public bool ReloadOnSwitch
		{
			get { return false; }
		}

		public void ShowInfo()
		{
		}

		public bool CanShowInfo()
		{
			return false;
		}
		#endregion
	}

	/// <summary>The page of frame profiles: the part files hold no frame data, so it shows none and changes nothing.</summary>
	public class FrameDesignEdit : ControlC, I_EditControl
	{
		public EditReport Report { get; set; }
		public void SetMode(EDIT_MODE em, PART_TYPE pt) { }
		public bool Validate(PART_TYPE pt, LogMan lm) { return true; }
		public void UpdateView() { }
		public void LoadData() { }
		public void SaveData() { }
		public bool ReloadOnSwitch { get { return false; } }
		public void ShowInfo() { }
		public bool CanShowInfo() { return false; }
	}
}
