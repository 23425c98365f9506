/*
 * Shows and stores the PartFinder options: placing parts as simplified, the action after
 * execution, recalling the last category, documents per page and the top-most mode. The
 * constructor wires the radio buttons and loads stored values into the controls with readReg. It
 * then enables or disables controls by license mode, CAD type and the PFA setting. OK saves the
 * values with writeReg and closes, and OnClosed reloads them so the form shows stored values
 * again. OnLoad records the top-most state, and OnClosing raises PFTopMostChanged when the
 * checkbox differs from it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AlleVia;
using AlleVia.SMAP.Base;
using RadioButtonC = AlleVia.Common.UserInterfaces.Controls.RadioButtonC;
using HelpSettings = AlleVia.Common.UserInterfaces.Controls.HelpSettings;
using Unicad = AlleVia.SMAP.Base.Unicad;

namespace AlleVia.SMAP.PartFinderLib
{
	#region Options
	/// <summary>
	/// Options provides the user interface to adjust various options used throughout the PartFinder
	/// such as actions to take after the user input execution.
	/// Part of PartFinder API.
	/// </summary>
	[ComVisible(false)]
	public class Options : AlleVia.Common.UserInterfaces.Controls.FormC
	{
		#region Enumeration
		/// <summary>
		/// Values are stored as integers and used as indexes into arrAA, so HIDE, SHOW, MINIMIZE
		/// must keep the same order as rbHide, rbShow, rbMinimize in the constructor's AddRange.
		/// </summary>
		public enum AfterActionEnum
		{
			HIDE,
			SHOW,
			MINIMIZE
		}
		#endregion

		#region Variables
		public const AfterActionEnum DEF_AFTER_ACTION = AfterActionEnum.MINIMIZE;

		/// <summary>
		/// Keys are passed to PFCore.ReadReg and PFCore.writeReg; renaming one loses the value
		/// stored under the old key.
		/// </summary>
		internal const string simplifyKey = "simplify";
		internal const string afterActionKey = "afterAction";
		internal const string recallLastCatKey = "recallLastCategory";
		internal const string DOC_PER_PAGE_KEY = "DocPerPageIndex";
		internal const string PF_TOP_MOST_KEY = "PFTopMost";
		internal const string PF_CHECK_PHYS_MEM_KEY = "PFCheckPhysMem";
		internal const string PF_PHYS_MEM_THRESHHOLD_KEY = "PFPhysMemThreshold";

		protected HelpProvider hpPFOpt;
    private System.ComponentModel.IContainer components;

	  protected AlleVia.Common.LangRes langRes1;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblAfterAction;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnOK;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rbMinimize;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rbShow;
		internal AlleVia.Common.UserInterfaces.Controls.GroupBoxC grbActionOptions;
		internal AlleVia.Common.UserInterfaces.Controls.GroupBoxC grbCommonOptions;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkRecall;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkSimplify;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rbHide;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblDocPerPage;
		internal AlleVia.Common.UserInterfaces.Controls.ComboC cmbDocPerPage;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkPFTopMost;
		/// <summary>
		/// arrAA maps each after-action radio button to an enum value by its position in the list.
		/// </summary>
		protected ArrayList arrAA = new ArrayList();
		protected ArrayList arrPS = new ArrayList();
		/// <summary>
		/// This is the current after-action choice. A click sets it, OK stores it, and closing
		/// resets it from storage.
		/// </summary>
		protected AfterActionEnum lastAA;
		protected Preview.StyleEnum lastPS;
		protected bool oldASMAsWF;
		protected Preview.StyleEnum oldPS;
		/// <summary>
		/// Holds the top-most checkbox state when the form loads, for comparison in OnClosing; it
		/// is set only when Settings.PFA is false.
		/// </summary>
		protected bool oldPFTopMost;
	    private  readonly bool isPFALicense;
	    internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC pnlMain;
		internal AlleVia.Common.UserInterfaces.Controls.RibbonMainC RibbonMainC1;
    private AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC btnHelp;
    #endregion

    #region Constructor
    public Options()
		{
		  InitializeComponent();
			rbHide.Click += new System.EventHandler(this.rbAfterAction_Click);
			rbShow.Click += new System.EventHandler(this.rbAfterAction_Click);
      rbMinimize.Click += new System.EventHandler(this.rbAfterAction_Click);
			btnOK.Click += new System.EventHandler(this.btnOK_Click);
			#region Initialize controls

			// The setup below reads stored settings and license state, and it is skipped when the
			// form is hosted in the designer.
			if (! this.DesignMode)
			{
			  HelpSettings helpSettings = Settings.CreateHelpSettings("PartFinder", HelpKeyword);

			  Initialize(LocalLRS.CreateILRSx(), BaseSettings.SettingsManagerRoaming, helpSettings);

        btnHelp.Image = (System.Drawing.Image)Resources._16_Help.ToBitmap();
        btnHelp.Tooltip = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "btnHelp.Tooltip", "#Help tooltip"];
			  btnHelp.Click += (sender, e) => System.Windows.Forms.Help.ShowHelp(this, HelpNamespace, HelpKeyword);
			  // arrAA must be filled before readReg, which indexes it with the stored after-action
			  // value.
			  arrAA.AddRange(new System.Windows.Forms.Control[]{rbHide, rbShow, rbMinimize});

        readReg();

        grbActionOptions.Enabled = PFCore.LicMode.allowActions();
        chkPFTopMost.Enabled = !Settings.PFA;
        lblDocPerPage.Enabled = PFCore.LicMode.allowQuery();
        cmbDocPerPage.Enabled = PFCore.LicMode.allowQuery();
			  // For ASY, simplify is also forced unchecked in readReg and never written by
			  // writeReg.
			  chkSimplify.Enabled = Unicad.CADMaster.CADType != Common.Streams.CAD_TYPE.ASY;

			  // Scales the design height of 311 by the screen ratio. For example, a ratio of 1.25
			  // gives 388.75, and the int cast truncates that to 388.
			  Height = (int)(311d * Utils.GetScreenRatioY2());
			}
			#endregion
		}
		#endregion

		#region Dispose
		protected override void Dispose( bool disposing )
		{
			if (disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

    #region Data Properties
    /// <summary>
    /// Gets the user selected action to perform after execution.
    /// </summary>
    public AfterActionEnum AfterAction
		{
			get
			{
				return this.lastAA;
			}
		}
		
		/// <summary>
		/// Gets the user selected number of docs per page.
		/// </summary>
		public int DocPerPage
		{
			get
			{
				// SelectedIndex stays -1 when queries are not allowed, because readReg then
				// selects nothing, so 100 is returned. Otherwise the item is one of the strings
				// "50" to "1000", converted to int.
				if(this.cmbDocPerPage.SelectedIndex < 0) return 100;
				return Convert.ToInt32(this.cmbDocPerPage.SelectedItem);
			}
		}

		/// <summary>
		/// Gets the user selected PF top most mode.
		/// </summary>
		public bool PFTopMost
		{
			get
			{
				return this.chkPFTopMost.Checked;
			}
		}

		#endregion

		#region Windows Form Designer generated code
	    /// <summary>
	    ///     Required method for Designer support - do not modify
	    ///     the contents of this method with the code editor.
	    /// </summary>
	    [System.Diagnostics.DebuggerStepThrough]
	    private void InitializeComponent()
	    {
	        this.components = new System.ComponentModel.Container();
	        var resources = new System.ComponentModel.ComponentResourceManager(typeof(Options));
	        this.langRes1 = new AlleVia.Common.LangRes(this.components);
	        this.lblAfterAction = new AlleVia.Common.UserInterfaces.Controls.LabelC();
	        this.btnOK = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
	        this.rbMinimize = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
	        this.rbShow = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
	        this.rbHide = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
	        this.grbActionOptions = new AlleVia.Common.UserInterfaces.Controls.GroupBoxC();
	        this.chkSimplify = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
	        this.grbCommonOptions = new AlleVia.Common.UserInterfaces.Controls.GroupBoxC();
	        this.chkPFTopMost = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
	        this.cmbDocPerPage = new AlleVia.Common.UserInterfaces.Controls.ComboC();
	        this.lblDocPerPage = new AlleVia.Common.UserInterfaces.Controls.LabelC();
	        this.chkRecall = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
	        this.hpPFOpt = new System.Windows.Forms.HelpProvider();
	        this.pnlMain = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
	        this.RibbonMainC1 = new AlleVia.Common.UserInterfaces.Controls.RibbonMainC();
	        this.btnHelp = new AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC();
	        ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
	        this.grbActionOptions.SuspendLayout();
	        this.grbCommonOptions.SuspendLayout();
	        this.pnlMain.SuspendLayout();
	        this.SuspendLayout();
	        // langRes1
	        this.langRes1.SetLRSable(this.vlValidator, AlleVia.Common.LRSOption.FullNameResString);
	        this.langRes1.ControlClass = "Options";
	        this.langRes1.Namespace = "";
	        this.langRes1.Parent = this;
	        // lblAfterAction
	        this.lblAfterAction.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
	        this.lblAfterAction.BackColor = System.Drawing.Color.Transparent;
	        this.lblAfterAction.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
	        this.lblAfterAction.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.lblAfterAction.Location = new System.Drawing.Point(11, 55);
	        this.langRes1.SetLRSable(this.lblAfterAction, AlleVia.Common.LRSOption.FullNameResString);
	        this.lblAfterAction.Name = "lblAfterAction";
	        this.lblAfterAction.Size = new System.Drawing.Size(67, 16);
	        this.lblAfterAction.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
	        this.lblAfterAction.TabIndex = 1;
	        this.lblAfterAction.Text = "After Action :";
	        // btnOK
	        this.btnOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
	        this.btnOK.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
	        this.btnOK.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
	        this.btnOK.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.btnOK.Location = new System.Drawing.Point(257, 247);
	        this.langRes1.SetLRSable(this.btnOK, AlleVia.Common.LRSOption.FullNameResString);
	        this.btnOK.Name = "btnOK";
	        this.btnOK.Size = new System.Drawing.Size(128, 28);
	        this.btnOK.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
	        this.btnOK.TabIndex = 2;
	        this.btnOK.Text = "OK";
	        // rbMinimize
	        this.rbMinimize.AutoSize = false;
	        this.rbMinimize.BackColor = System.Drawing.Color.Transparent;
	        this.rbMinimize.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
	        this.rbMinimize.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
	        this.rbMinimize.Checked = true;
	        this.rbMinimize.CheckState = System.Windows.Forms.CheckState.Checked;
	        this.rbMinimize.CheckValue = "Y";
	        this.rbMinimize.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.rbMinimize.Location = new System.Drawing.Point(261, 72);
	        this.langRes1.SetLRSable(this.rbMinimize, AlleVia.Common.LRSOption.FullNameResString);
	        this.rbMinimize.Name = "rbMinimize";
	        this.rbMinimize.Size = new System.Drawing.Size(115, 37);
	        this.rbMinimize.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
	        this.rbMinimize.TabIndex = 4;
	        this.rbMinimize.Text = "Minimize";
	        // rbShow
	        this.rbShow.AutoSize = false;
	        this.rbShow.BackColor = System.Drawing.Color.Transparent;
	        this.rbShow.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
	        this.rbShow.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
	        this.rbShow.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.rbShow.Location = new System.Drawing.Point(136, 72);
	        this.langRes1.SetLRSable(this.rbShow, AlleVia.Common.LRSOption.FullNameResString);
	        this.rbShow.Name = "rbShow";
	        this.rbShow.Size = new System.Drawing.Size(115, 37);
	        this.rbShow.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
	        this.rbShow.TabIndex = 3;
	        this.rbShow.Text = "Show";
	        // rbHide
	        this.rbHide.AutoSize = false;
	        this.rbHide.BackColor = System.Drawing.Color.Transparent;
	        this.rbHide.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
	        this.rbHide.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
	        this.rbHide.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.rbHide.Location = new System.Drawing.Point(15, 72);
	        this.langRes1.SetLRSable(this.rbHide, AlleVia.Common.LRSOption.FullNameResString);
	        this.rbHide.Name = "rbHide";
	        this.rbHide.Size = new System.Drawing.Size(115, 37);
	        this.rbHide.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
	        this.rbHide.TabIndex = 2;
	        this.rbHide.Text = "Close";
	        // grbActionOptions
	        this.grbActionOptions.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
	        this.grbActionOptions.BackColor = System.Drawing.Color.Transparent;
	        this.grbActionOptions.Controls.Add(this.chkSimplify);
	        this.grbActionOptions.Controls.Add(this.lblAfterAction);
	        this.grbActionOptions.Controls.Add(this.rbHide);
	        this.grbActionOptions.Controls.Add(this.rbShow);
	        this.grbActionOptions.Controls.Add(this.rbMinimize);
	        this.grbActionOptions.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
	        this.grbActionOptions.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.grbActionOptions.ForeColor = System.Drawing.Color.Black;
	        this.grbActionOptions.Location = new System.Drawing.Point(3, 129);
	        this.langRes1.SetLRSable(this.grbActionOptions, AlleVia.Common.LRSOption.FullNameResString);
	        this.grbActionOptions.Name = "grbActionOptions";
	        this.grbActionOptions.Size = new System.Drawing.Size(382, 113);
	        this.grbActionOptions.TabIndex = 1;
	        this.grbActionOptions.TabStop = false;
	        this.grbActionOptions.Text = "Action options";
	        // chkSimplify
	        this.chkSimplify.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
	        this.chkSimplify.BackColor = System.Drawing.Color.Transparent;
	        this.chkSimplify.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
	        this.chkSimplify.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.chkSimplify.Location = new System.Drawing.Point(15, 31);
	        this.langRes1.SetLRSable(this.chkSimplify, AlleVia.Common.LRSOption.FullNameResString);
	        this.chkSimplify.Name = "chkSimplify";
	        this.chkSimplify.Size = new System.Drawing.Size(125, 16);
	        this.chkSimplify.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
	        this.chkSimplify.TabIndex = 0;
	        this.chkSimplify.Text = "Place part as simplify";
	        // grbCommonOptions
	        this.grbCommonOptions.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
	        this.grbCommonOptions.BackColor = System.Drawing.Color.Transparent;
	        this.grbCommonOptions.Controls.Add(this.chkPFTopMost);
	        this.grbCommonOptions.Controls.Add(this.cmbDocPerPage);
	        this.grbCommonOptions.Controls.Add(this.lblDocPerPage);
	        this.grbCommonOptions.Controls.Add(this.chkRecall);
	        this.grbCommonOptions.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.grbCommonOptions.ForeColor = System.Drawing.Color.Black;
	        this.grbCommonOptions.Location = new System.Drawing.Point(3, 3);
	        this.langRes1.SetLRSable(this.grbCommonOptions, AlleVia.Common.LRSOption.FullNameResString);
	        this.grbCommonOptions.Name = "grbCommonOptions";
	        this.grbCommonOptions.Size = new System.Drawing.Size(382, 120);
	        this.grbCommonOptions.TabIndex = 0;
	        this.grbCommonOptions.TabStop = false;
	        this.grbCommonOptions.Text = "Common options";
	        // chkPFTopMost
	        this.chkPFTopMost.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
	        this.chkPFTopMost.BackColor = System.Drawing.Color.Transparent;
	        this.chkPFTopMost.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
	        this.chkPFTopMost.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.chkPFTopMost.Location = new System.Drawing.Point(16, 53);
	        this.langRes1.SetLRSable(this.chkPFTopMost, AlleVia.Common.LRSOption.FullNameResString);
	        this.chkPFTopMost.Name = "chkPFTopMost";
	        this.chkPFTopMost.Size = new System.Drawing.Size(139, 16);
	        this.chkPFTopMost.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
	        this.chkPFTopMost.TabIndex = 1;
	        this.chkPFTopMost.Text = "#Top most (CAD mode)";
	        // cmbDocPerPage
	        this.cmbDocPerPage.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
	        this.cmbDocPerPage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
	        this.cmbDocPerPage.FlatStyle = System.Windows.Forms.FlatStyle.Standard;
	        this.cmbDocPerPage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.cmbDocPerPage.ForeColor = System.Drawing.Color.Black;
	        this.cmbDocPerPage.FormattingEnabled = true;
	        this.cmbDocPerPage.Items.AddRange(new object[] {
            "50",
            "100",
            "200",
            "500",
            "1000"});
	        this.cmbDocPerPage.Location = new System.Drawing.Point(288, 75);
	        this.langRes1.SetLRSable(this.cmbDocPerPage, AlleVia.Common.LRSOption.Default);
	        this.cmbDocPerPage.Name = "cmbDocPerPage";
	        this.cmbDocPerPage.Size = new System.Drawing.Size(78, 21);
	        this.cmbDocPerPage.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
	        this.cmbDocPerPage.TabIndex = 3;
	        // lblDocPerPage
	        this.lblDocPerPage.Anchor = (System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
	        this.lblDocPerPage.AutoSize = false;
	        this.lblDocPerPage.BackColor = System.Drawing.Color.Transparent;
	        this.lblDocPerPage.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
	        this.lblDocPerPage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.lblDocPerPage.Location = new System.Drawing.Point(15, 75);
	        this.langRes1.SetLRSable(this.lblDocPerPage, AlleVia.Common.LRSOption.FullNameResString);
	        this.lblDocPerPage.Name = "lblDocPerPage";
	        this.lblDocPerPage.Size = new System.Drawing.Size(267, 36);
	        this.lblDocPerPage.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
	        this.lblDocPerPage.TabIndex = 2;
	        this.lblDocPerPage.Text = "#Number of documents per page in queries :";
	        this.lblDocPerPage.TextLineAlignment = System.Drawing.StringAlignment.Near;
	        this.lblDocPerPage.WordWrap = true;
	        // chkRecall
	        this.chkRecall.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
	        this.chkRecall.BackColor = System.Drawing.Color.Transparent;
	        this.chkRecall.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
	        this.chkRecall.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.chkRecall.Location = new System.Drawing.Point(16, 31);
	        this.langRes1.SetLRSable(this.chkRecall, AlleVia.Common.LRSOption.FullNameResString);
	        this.chkRecall.Name = "chkRecall";
	        this.chkRecall.Size = new System.Drawing.Size(270, 16);
	        this.chkRecall.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
	        this.chkRecall.TabIndex = 0;
	        this.chkRecall.Text = "Recall the last user standard on next program start";
            this.langRes1.SetLRSable(this.hpPFOpt, AlleVia.Common.LRSOption.FullNameResString);
	        // pnlMain
	        this.pnlMain.CanvasColor = System.Drawing.SystemColors.Control;
	        this.pnlMain.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
	        this.pnlMain.Controls.Add(this.grbCommonOptions);
	        this.pnlMain.Controls.Add(this.btnOK);
	        this.pnlMain.Controls.Add(this.grbActionOptions);
	        this.pnlMain.DisabledBackColor = System.Drawing.Color.Empty;
	        this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
	        this.pnlMain.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.pnlMain.Location = new System.Drawing.Point(5, 29);
	        this.langRes1.SetLRSable(this.pnlMain, AlleVia.Common.LRSOption.Default);
	        this.pnlMain.Name = "pnlMain";
	        this.pnlMain.Size = new System.Drawing.Size(390, 277);
	        this.pnlMain.Style.Alignment = System.Drawing.StringAlignment.Center;
	        this.pnlMain.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemBackground;
	        this.pnlMain.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
	        this.pnlMain.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemBorder;
	        this.pnlMain.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
	        this.pnlMain.Style.GradientAngle = 90;
	        this.pnlMain.TabIndex = 0;
	        this.pnlMain.Text = "AbsolutePanelC1";
	        // RibbonMainC1
	        this.RibbonMainC1.AutoExpand = false;
	        this.RibbonMainC1.BackColor = System.Drawing.Color.FromArgb(((int)(255)), ((int)(255)), ((int)(255)));
	        this.RibbonMainC1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
	        this.RibbonMainC1.CanCustomize = false;
	        this.RibbonMainC1.CaptionHeight = 26;
	        this.RibbonMainC1.CaptionVisible = true;
	        this.RibbonMainC1.Dock = System.Windows.Forms.DockStyle.Top;
	        this.RibbonMainC1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
	            ((byte)(238)));
	        this.RibbonMainC1.ForeColor = System.Drawing.Color.Black;
	        this.RibbonMainC1.KeyTipsFont = new System.Drawing.Font("Tahoma", 7F);
	        this.RibbonMainC1.Location = new System.Drawing.Point(5, 1);
	        this.langRes1.SetLRSable(this.RibbonMainC1, AlleVia.Common.LRSOption.Default);
	        this.RibbonMainC1.Name = "RibbonMainC1";
	        this.RibbonMainC1.QuickToolbarItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnHelp});
	        this.RibbonMainC1.Size = new System.Drawing.Size(390, 28);
	        this.RibbonMainC1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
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
	        this.RibbonMainC1.TabGroupHeight = 0;
	        this.RibbonMainC1.TabIndex = 1;
	        this.RibbonMainC1.Text = "@ribbonMainC1";
	        // btnHelp
	        this.btnHelp.AutoExpandOnClick = true;
	        this.btnHelp.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
	        this.btnHelp.ImageFixedSize = new System.Drawing.Size(16, 16);
	        this.btnHelp.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
	        this.langRes1.SetLRSable(this.btnHelp, AlleVia.Common.LRSOption.FullNameResString);
	        this.btnHelp.Name = "btnHelp";
	        this.btnHelp.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.F1);
	        this.btnHelp.Tooltip = "Open the help file";
	        this.btnHelp.ToolTipText = "Open the help file";
	        // Options
	        this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
	        this.ClientSize = new System.Drawing.Size(400, 311);
	        this.Controls.Add(this.pnlMain);
	        this.Controls.Add(this.RibbonMainC1);
	        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
	        this.FormType = AlleVia.Common.UserInterfaces.Controls.FormC.eFormType.ToolForm;
	        this.HelpKeyword = "Other_Options.htm";
	        this.HelpNavigator = System.Windows.Forms.HelpNavigator.Topic;
	        this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
	        this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.FullNameResString);
	        this.MaximizeBox = false;
	        this.MinimumSize = new System.Drawing.Size(400, 311);
	        this.Name = "Options";
	        this.hpPFOpt.SetShowHelp(this, true);
	        this.ShowIcon = false;
	        this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
	        this.Text = "PartFinder Options";
	        this.TopMost = true;
	        ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
	        this.grbActionOptions.ResumeLayout(false);
	        this.grbActionOptions.PerformLayout();
	        this.grbCommonOptions.ResumeLayout(false);
	        this.grbCommonOptions.PerformLayout();
	        this.pnlMain.ResumeLayout(false);
	        this.ResumeLayout(false);

	    }
	    #endregion

		#region Events
		public event System.EventHandler PFTopMostChanged;
		#endregion

		#region Basic Functionality
		protected void readReg()
		{
			this.chkSimplify.Checked = Unicad.CADMaster.CADType != Common.Streams.CAD_TYPE.ASY &&
			  General.StrToBool(PFCore.ReadReg(simplifyKey, false.ToString()));
			// If the stored value is numeric but not an enum member, for example 7, the next line
			// falls back to MINIMIZE. A non-numeric string makes Convert.ToInt32 throw.
			this.lastAA = (AfterActionEnum)Convert.ToInt32(PFCore.ReadReg(afterActionKey, ((int)AfterActionEnum.MINIMIZE).ToString()));
			if(!Enum.IsDefined(typeof(AfterActionEnum), lastAA)) lastAA = AfterActionEnum.MINIMIZE;
			((RadioButtonC)this.arrAA[(int)lastAA]).Checked = true;
			this.chkRecall.Checked = General.StrToBool(PFCore.ReadReg(recallLastCatKey, true.ToString()));
			if(!Enum.IsDefined(typeof(Preview.StyleEnum), lastPS)) lastPS = Preview.StyleEnum.BITMAP;
			// The combo index is stored, not the count itself. The default "1" selects the "100"
			// item.
			if(PFCore.LicMode.allowQuery())
			  cmbDocPerPage.SelectedIndex = GeneralBase.StrToInt(PFCore.ReadReg(DOC_PER_PAGE_KEY, "1"));

			// Under PFA the top-most value is neither read nor written, and the checkbox is
			// disabled in the constructor.
			if(! Settings.PFA)
			  chkPFTopMost.Checked = General.StrToBool(PFCore.ReadReg(PF_TOP_MOST_KEY, "false"));
		}

		/// <summary>
		/// Uses the same conditions as readReg, so a setting that is skipped keeps its previously
		/// stored value.
		/// </summary>
		protected void writeReg()
		{
			if(Unicad.CADMaster.CADType != Common.Streams.CAD_TYPE.ASY)
				PFCore.writeReg(simplifyKey, this.chkSimplify.Checked.ToString());
			PFCore.writeReg(afterActionKey, Convert.ToInt32(lastAA).ToString());
			PFCore.writeReg(recallLastCatKey, this.chkRecall.Checked.ToString());
			if(PFCore.LicMode.allowQuery())
				PFCore.writeReg(DOC_PER_PAGE_KEY, this.cmbDocPerPage.SelectedIndex.ToString());
			if(! Settings.PFA)
				PFCore.writeReg(PF_TOP_MOST_KEY, this.chkPFTopMost.Checked.ToString());
		}

		/// <summary>
		/// Writing before Close matters because OnClosed calls readReg, which would otherwise
		/// restore the old values into the controls.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this.writeReg();
			this.Close();
		}

		private void rbAfterAction_Click(object sender, System.EventArgs e)
		{
			// The sender's position in arrAA becomes the enum value, so this relies on the order
			// of AddRange.
			this.lastAA = (AfterActionEnum)this.arrAA.IndexOf((RadioButtonC)sender);
		}

		private void rbPrevType_Click(object sender, System.EventArgs e)
		{
			this.lastPS = (Preview.StyleEnum)this.arrPS.IndexOf((RadioButtonC)sender);
		}
		#endregion

		#region Overrides
		/// <summary>
		/// Reloads the controls from storage. Changes made without pressing OK are discarded, and a
		/// reused form instance shows the stored values.
		/// </summary>
		protected override void OnClosed( EventArgs e )
		{
			base.OnClosed( e );
			this.readReg();
		}

    protected override void OnClosing( System.ComponentModel.CancelEventArgs e )
    {			
      // Runs before OnClosed's readReg, so it compares the user's checkbox state, not the reloaded
      // one, with the snapshot from OnLoad.
      if(! Settings.PFA && oldPFTopMost != this.chkPFTopMost.Checked)
        if(PFTopMostChanged != null) PFTopMostChanged((object)this, new System.EventArgs());
      base.OnClosing( e );
    }

		protected override void OnLoad( EventArgs e )
		{
			base.OnLoad( e );
			this.oldPS = this.lastPS;			
			if(! Settings.PFA) this.oldPFTopMost = this.chkPFTopMost.Checked;
		}
		#endregion

		#region Properties
		public HelpProvider HelpProvider 
		{
			get { return hpPFOpt; }
		}
		#endregion
		#region Localize
		/// <summary>
		/// Localization is done by setting CallInEndInit and calling EndInit on langRes1, the
		/// component that InitializeComponent registered each control with via SetLRSable.
		/// </summary>
		public override void Localize(AlleVia.Common.ILRS Lrs)
		{
			langRes1.CallInEndInit = true;
			langRes1.EndInit();
		}
		#endregion
	}
	#endregion
}
