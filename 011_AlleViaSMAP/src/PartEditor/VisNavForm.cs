/*
 * Runs a dialog that sets the visual navigation code and thumbnail of the stream held by the edit
 * report. LoadData fills the fields from the stream header and binds the navigation tree to an
 * EditVisNavReport for the stream's language. SelectCat loads the data, preselects the parent node
 * and shows the dialog modally. Picking a node fills the parent code, and that change fills the
 * end code. OK checks the combined code, updates the catalog image, writes the code back to the
 * header and saves user nodes. Report must be set before any of this runs.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Imaging;
using System.Collections.Generic;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;
using AlleVia.Common;
using Microsoft.VisualBasic;
using AlleVia.Common.UserInterfaces.Controls;
using DevComponents.DotNetBar;
using AlleVia.Common.Streams;

namespace AlleVia.SMAP.PartEditor
{
	public class VisNavForm : FormC, I_EditControl
	{

		public VisNavForm()
		{
			InitializeComponent();

			// This handler recomputes the end part each time the parent code changes, so a node
			// selection drives both fields.
			txtVisNavCatParent.TextChanged += txtVisNavCatParent_TextChanged;
			btnEndImage.Click += btnEndImage_Click;
			pbxEndCat.DoubleClick += pbxEndCat_DoubleClick;
			btnCancel.Click += btnCancel_Click;
			btnOK.Click += btnOK_Click;
			ctrVisNav.SelectedVisualNodeChanged += ctrVisNav_SelectedVisualNodeChanged;
			this.Closing += frmCategory_Closing;
			this.Load += frmCategory_Load;

			// Initialize
			HelpSettings hlp = Settings.CreateHelpSettings("PartEditor", null);
			Initialize(LocalLRS.CreateILRSx(), BaseSettings.SettingsManagerRoaming, hlp);

			btnHelp.Image = Resources._16_Help.ToBitmap();
			btnHelp.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.Controls", "btnHelp.Tooltip", "#Help tooltip"];
			btnHelp.Click += delegate (object sender, EventArgs e)
			{
				Help.ShowHelp(this, HelpNamespace, HelpKeyword);
			};

			this.TopMost = this.FindForm().TopMost;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Fields

		/// <summary>
		/// Created on the first LoadData call. It is replaced when its loaded language differs from
		/// the one needed, and it holds the user nodes saved on OK.
		/// </summary>
		private EditVisNavReport repVisNav = null;
		private IContainer components;
		internal EditVisNavControl ctrVisNav;
		internal ButtonC btnOK;
		internal ButtonC btnCancel;
		internal GroupBoxC grbEndCat;
		internal PictureBox pbxEndCat;
		internal TextBoxC txtCatSpec;
		internal LabelC lblCatSpec;
		internal LabelC lblEndImage;
		internal TextBoxC txtEndImage;
		internal ButtonC btnEndImage;
		internal LabelC lblVisNavCat;
		internal TextBoxC txtVisNavCatEnd;
		internal TextBoxC txtVisNavCatParent;
		internal LabelC lblEndDot;
		internal GroupBoxC grbParentCat;
		internal AbsolutePanelC pnlMain;
		internal AbsolutePanelC AbsolutePanelC2;
		internal RibbonMainC RibbonMainC1;
		private ToolStripMenuItemC btnHelp;
		internal HelpProvider hlpVisNav;
		protected LangRes langRes1;
		/// <summary>
		/// Set through Report. LoadData, SelectCat and the OK and parent-text handlers all
		/// dereference it without a null check.
		/// </summary>
		protected EditReport er;
		#endregion

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(VisNavForm));
			this.langRes1 = new LangRes(this.components);
			this.ctrVisNav = new EditVisNavControl();
			this.btnOK = new ButtonC();
			this.btnCancel = new ButtonC();
			this.grbEndCat = new GroupBoxC();
			this.txtVisNavCatParent = new TextBoxC();
			this.lblVisNavCat = new LabelC();
			this.txtVisNavCatEnd = new TextBoxC();
			this.btnEndImage = new ButtonC();
			this.lblEndImage = new LabelC();
			this.txtEndImage = new TextBoxC();
			this.lblCatSpec = new LabelC();
			this.txtCatSpec = new TextBoxC();
			this.pbxEndCat = new PictureBox();
			this.lblEndDot = new LabelC();
			this.grbParentCat = new GroupBoxC();
			this.hlpVisNav = new HelpProvider();
			this.pnlMain = new AbsolutePanelC();
			this.AbsolutePanelC2 = new AbsolutePanelC();
			this.RibbonMainC1 = new RibbonMainC();
			this.btnHelp = new ToolStripMenuItemC();
			((ISupportInitialize)(this.langRes1)).BeginInit();
			this.grbEndCat.SuspendLayout();
			((ISupportInitialize)(this.pbxEndCat)).BeginInit();
			this.grbParentCat.SuspendLayout();
			this.pnlMain.SuspendLayout();
			this.SuspendLayout();
			//
			// langRes1
			//
			this.langRes1.SetLRSable(this.vlValidator, LRSOption.Yes);
			this.langRes1.ControlClass = "VisNavForm";
			this.langRes1.Namespace = "";
			this.langRes1.Parent = this;
			//
			// ctrVisNav
			//
			this.ctrVisNav.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.ctrVisNav.BackColor = Color.Transparent;
			this.ctrVisNav.CurrentLevelVNC = null;
			this.ctrVisNav.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.ctrVisNav.Location = new Point(8, 23);
			this.langRes1.SetLRSable(this.ctrVisNav, LRSOption.Yes);
			this.ctrVisNav.Name = "ctrVisNav";
			this.ctrVisNav.Size = new Size(466, 167);
			this.ctrVisNav.TabIndex = 0;
			//
			// btnOK
			//
			this.btnOK.AccessibleRole = AccessibleRole.PushButton;
			this.btnOK.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
			this.btnOK.ColorTable = ((eButtonColor)(3));
			this.btnOK.Enabled = false;
			this.btnOK.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.btnOK.Location = new Point(350, 358);
			this.langRes1.SetLRSable(this.btnOK, LRSOption.Yes);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new Size(128, 28);
			this.btnOK.Style = ((eDotNetBarStyle)(9));
			this.btnOK.TabIndex = 3;
			this.btnOK.Text = "OK";
			//
			// btnCancel
			//
			this.btnCancel.AccessibleRole = AccessibleRole.PushButton;
			this.btnCancel.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
			this.btnCancel.ColorTable = ((eButtonColor)(3));
			this.btnCancel.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.btnCancel.Location = new Point(216, 358);
			this.langRes1.SetLRSable(this.btnCancel, LRSOption.Yes);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new Size(128, 28);
			this.btnCancel.Style = ((eDotNetBarStyle)(9));
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Cancel";
			//
			// grbEndCat
			//
			this.grbEndCat.Anchor = ((AnchorStyles)(((AnchorStyles.Bottom | AnchorStyles.Left) | AnchorStyles.Right)));
			this.grbEndCat.BackColor = Color.Transparent;
			this.grbEndCat.Controls.Add(this.txtVisNavCatParent);
			this.grbEndCat.Controls.Add(this.lblVisNavCat);
			this.grbEndCat.Controls.Add(this.txtVisNavCatEnd);
			this.grbEndCat.Controls.Add(this.btnEndImage);
			this.grbEndCat.Controls.Add(this.lblEndImage);
			this.grbEndCat.Controls.Add(this.txtEndImage);
			this.grbEndCat.Controls.Add(this.lblCatSpec);
			this.grbEndCat.Controls.Add(this.txtCatSpec);
			this.grbEndCat.Controls.Add(this.pbxEndCat);
			this.grbEndCat.Controls.Add(this.lblEndDot);
			this.grbEndCat.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.grbEndCat.ForeColor = Color.Black;
			this.grbEndCat.Location = new Point(4, 212);
			this.langRes1.SetLRSable(this.grbEndCat, LRSOption.Yes);
			this.grbEndCat.Name = "grbEndCat";
			this.grbEndCat.Size = new Size(482, 140);
			this.grbEndCat.TabIndex = 1;
			this.grbEndCat.TabStop = false;
			this.grbEndCat.Text = "End category";
			//
			// txtVisNavCatParent
			//
			this.txtVisNavCatParent.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.txtVisNavCatParent.BackColor = Color.White;
			this.txtVisNavCatParent.Border.CornerType = eCornerType.Square;
			this.txtVisNavCatParent.DisabledBackColor = Color.White;
			this.txtVisNavCatParent.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.txtVisNavCatParent.ForeColor = Color.Black;
			this.txtVisNavCatParent.Location = new Point(314, 24);
			this.langRes1.SetLRSable(this.txtVisNavCatParent, LRSOption.No);
			this.txtVisNavCatParent.Name = "txtVisNavCatParent";
			this.txtVisNavCatParent.ReadOnly = true;
			this.txtVisNavCatParent.Size = new Size(82, 15);
			this.txtVisNavCatParent.TabIndex = 1;
			this.txtVisNavCatParent.TextAlign = HorizontalAlignment.Right;
			//
			// lblVisNavCat
			//
			this.lblVisNavCat.BackColor = Color.Transparent;
			this.lblVisNavCat.BackgroundStyle.CornerType = eCornerType.Square;
			this.lblVisNavCat.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.lblVisNavCat.Location = new Point(148, 24);
			this.langRes1.SetLRSable(this.lblVisNavCat, LRSOption.Yes);
			this.lblVisNavCat.Name = "lblVisNavCat";
			this.lblVisNavCat.Size = new Size(115, 16);
			this.lblVisNavCat.Style = ((eDotNetBarStyle)(9));
			this.lblVisNavCat.TabIndex = 0;
			this.lblVisNavCat.Text = "Visual navigation code:";
			//
			// txtVisNavCatEnd
			//
			this.txtVisNavCatEnd.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.txtVisNavCatEnd.BackColor = Color.White;
			this.txtVisNavCatEnd.Border.CornerType = eCornerType.Square;
			this.txtVisNavCatEnd.DisabledBackColor = Color.White;
			this.txtVisNavCatEnd.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.txtVisNavCatEnd.ForeColor = Color.Black;
			this.txtVisNavCatEnd.Location = new Point(410, 24);
			this.langRes1.SetLRSable(this.txtVisNavCatEnd, LRSOption.No);
			this.txtVisNavCatEnd.Name = "txtVisNavCatEnd";
			this.txtVisNavCatEnd.Size = new Size(60, 15);
			this.txtVisNavCatEnd.TabIndex = 3;
			//
			// btnEndImage
			//
			this.btnEndImage.AccessibleRole = AccessibleRole.PushButton;
			this.btnEndImage.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.btnEndImage.ColorTable = ((eButtonColor)(3));
			this.btnEndImage.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
			this.btnEndImage.Location = new Point(446, 112);
			this.btnEndImage.LRSable = LRSOption.No;
			this.langRes1.SetLRSable(this.btnEndImage, LRSOption.No);
			this.btnEndImage.Name = "btnEndImage";
			this.btnEndImage.Size = new Size(24, 21);
			this.btnEndImage.Style = ((eDotNetBarStyle)(9));
			this.btnEndImage.TabIndex = 8;
			this.btnEndImage.Text = "...";
			//
			// lblEndImage
			//
			this.lblEndImage.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.lblEndImage.BackColor = Color.Transparent;
			this.lblEndImage.BackgroundStyle.CornerType = eCornerType.Square;
			this.lblEndImage.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.lblEndImage.Location = new Point(148, 96);
			this.langRes1.SetLRSable(this.lblEndImage, LRSOption.Yes);
			this.lblEndImage.Name = "lblEndImage";
			this.lblEndImage.Size = new Size(101, 16);
			this.lblEndImage.Style = ((eDotNetBarStyle)(9));
			this.lblEndImage.TabIndex = 6;
			this.lblEndImage.Text = "Category thumbnail:";
			//
			// txtEndImage
			//
			this.txtEndImage.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.txtEndImage.BackColor = Color.White;
			this.txtEndImage.Border.CornerType = eCornerType.Square;
			this.txtEndImage.DisabledBackColor = Color.White;
			this.txtEndImage.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.txtEndImage.ForeColor = Color.Black;
			this.txtEndImage.Location = new Point(140, 112);
			this.langRes1.SetLRSable(this.txtEndImage, LRSOption.No);
			this.txtEndImage.Name = "txtEndImage";
			this.txtEndImage.ReadOnly = true;
			this.txtEndImage.Size = new Size(305, 15);
			this.txtEndImage.TabIndex = 7;
			//
			// lblCatSpec
			//
			this.lblCatSpec.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.lblCatSpec.BackColor = Color.Transparent;
			this.lblCatSpec.BackgroundStyle.CornerType = eCornerType.Square;
			this.lblCatSpec.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.lblCatSpec.Location = new Point(148, 52);
			this.langRes1.SetLRSable(this.lblCatSpec, LRSOption.Yes);
			this.lblCatSpec.Name = "lblCatSpec";
			this.lblCatSpec.Size = new Size(80, 16);
			this.lblCatSpec.Style = ((eDotNetBarStyle)(9));
			this.lblCatSpec.TabIndex = 4;
			this.lblCatSpec.Text = "Category name:";
			//
			// txtCatSpec
			//
			this.txtCatSpec.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.txtCatSpec.BackColor = Color.White;
			this.txtCatSpec.Border.CornerType = eCornerType.Square;
			this.txtCatSpec.DisabledBackColor = Color.White;
			this.txtCatSpec.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.txtCatSpec.ForeColor = Color.Black;
			this.txtCatSpec.Location = new Point(140, 68);
			this.langRes1.SetLRSable(this.txtCatSpec, LRSOption.No);
			this.txtCatSpec.Name = "txtCatSpec";
			this.txtCatSpec.ReadOnly = true;
			this.txtCatSpec.Size = new Size(330, 15);
			this.txtCatSpec.TabIndex = 5;
			//
			// pbxEndCat
			//
			this.pbxEndCat.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left)));
			this.pbxEndCat.BorderStyle = BorderStyle.FixedSingle;
			this.pbxEndCat.Location = new Point(8, 29);
			this.langRes1.SetLRSable(this.pbxEndCat, LRSOption.No);
			this.pbxEndCat.Name = "pbxEndCat";
			this.pbxEndCat.Size = new Size(124, 103);
			this.pbxEndCat.SizeMode = PictureBoxSizeMode.StretchImage;
			this.pbxEndCat.TabIndex = 0;
			this.pbxEndCat.TabStop = false;
			//
			// lblEndDot
			//
			this.lblEndDot.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.lblEndDot.BackColor = Color.Transparent;
			this.lblEndDot.BackgroundStyle.CornerType = eCornerType.Square;
			this.lblEndDot.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.lblEndDot.Location = new Point(402, 26);
			this.langRes1.SetLRSable(this.lblEndDot, LRSOption.No);
			this.lblEndDot.LRSable = LRSOption.No;
			this.lblEndDot.Name = "lblEndDot";
			this.lblEndDot.Size = new Size(6, 16);
			this.lblEndDot.Style = ((eDotNetBarStyle)(9));
			this.lblEndDot.TabIndex = 2;
			this.lblEndDot.Text = ".";
			//
			// grbParentCat
			//
			this.grbParentCat.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.grbParentCat.BackColor = Color.Transparent;
			this.grbParentCat.Controls.Add(this.ctrVisNav);
			this.grbParentCat.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.grbParentCat.ForeColor = Color.Black;
			this.grbParentCat.Location = new Point(4, 10);
			this.langRes1.SetLRSable(this.grbParentCat, LRSOption.Yes);
			this.grbParentCat.Name = "grbParentCat";
			this.grbParentCat.Size = new Size(482, 198);
			this.grbParentCat.TabIndex = 0;
			this.grbParentCat.TabStop = false;
			this.grbParentCat.Text = "Parent category";
			//
			// hlpVisNav
			//
			this.langRes1.SetLRSable(this.hlpVisNav, LRSOption.Yes);
			//
			// pnlMain
			//
			this.pnlMain.CanvasColor = SystemColors.Control;
			this.pnlMain.ColorSchemeStyle = ((eDotNetBarStyle)(9));
			this.pnlMain.Controls.Add(this.grbParentCat);
			this.pnlMain.Controls.Add(this.AbsolutePanelC2);
			this.pnlMain.Controls.Add(this.grbEndCat);
			this.pnlMain.Controls.Add(this.btnOK);
			this.pnlMain.Controls.Add(this.btnCancel);
			this.pnlMain.DisabledBackColor = Color.Empty;
			this.pnlMain.Dock = DockStyle.Fill;
			this.pnlMain.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.pnlMain.Location = new Point(5, 53);
			this.langRes1.SetLRSable(this.pnlMain, LRSOption.No);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new Size(490, 391);
			this.pnlMain.Style.Alignment = StringAlignment.Center;
			this.pnlMain.Style.BackColor1.ColorSchemePart = eColorSchemePart.PanelBackground;
			this.pnlMain.Style.Border = eBorderType.SingleLine;
			this.pnlMain.Style.BorderColor.ColorSchemePart = eColorSchemePart.PanelBorder;
			this.pnlMain.Style.ForeColor.ColorSchemePart = eColorSchemePart.PanelText;
			this.pnlMain.Style.GradientAngle = 90;
			this.pnlMain.TabIndex = 0;
			this.pnlMain.Text = "AbsolutePanelC1";
			//
			// AbsolutePanelC2
			//
			this.AbsolutePanelC2.CanvasColor = SystemColors.Control;
			this.AbsolutePanelC2.ColorSchemeStyle = ((eDotNetBarStyle)(9));
			this.AbsolutePanelC2.DisabledBackColor = Color.Empty;
			this.AbsolutePanelC2.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.AbsolutePanelC2.Location = new Point(35, 70);
			this.langRes1.SetLRSable(this.AbsolutePanelC2, LRSOption.No);
			this.AbsolutePanelC2.Name = "AbsolutePanelC2";
			this.AbsolutePanelC2.Size = new Size(200, 100);
			this.AbsolutePanelC2.Style.Alignment = StringAlignment.Center;
			this.AbsolutePanelC2.Style.BackColor1.ColorSchemePart = eColorSchemePart.PanelBackground;
			this.AbsolutePanelC2.Style.Border = eBorderType.SingleLine;
			this.AbsolutePanelC2.Style.BorderColor.ColorSchemePart = eColorSchemePart.PanelBorder;
			this.AbsolutePanelC2.Style.ForeColor.ColorSchemePart = eColorSchemePart.PanelText;
			this.AbsolutePanelC2.Style.GradientAngle = 90;
			this.AbsolutePanelC2.TabIndex = 4;
			this.AbsolutePanelC2.Text = "AbsolutePanelC2";
			//
			// RibbonMainC1
			//
			this.RibbonMainC1.AutoExpand = false;
			this.RibbonMainC1.BackColor = Color.FromArgb(255, 255, 255);
			this.RibbonMainC1.BackgroundStyle.CornerType = eCornerType.Square;
			this.RibbonMainC1.CanCustomize = false;
			this.RibbonMainC1.CaptionHeight = 26;
			this.RibbonMainC1.CaptionVisible = true;
			this.RibbonMainC1.Dock = DockStyle.Top;
			this.RibbonMainC1.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.RibbonMainC1.ForeColor = Color.Black;
			this.RibbonMainC1.Items.AddRange(new BaseItem[] { this.btnHelp });
			this.RibbonMainC1.KeyTipsFont = new Font("Tahoma", 7F);
			this.RibbonMainC1.Location = new Point(5, 1);
			this.langRes1.SetLRSable(this.RibbonMainC1, LRSOption.No);
			this.RibbonMainC1.Name = "RibbonMainC1";
			this.RibbonMainC1.Size = new Size(490, 52);
			this.RibbonMainC1.Style = ((eDotNetBarStyle)(9));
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
			//
			// btnHelp
			//
			this.btnHelp.AutoExpandOnClick = true;
			this.btnHelp.ButtonStyle = ((eButtonStyle)(2));
			this.btnHelp.ImageFixedSize = new Size(16, 16);
			this.btnHelp.ItemAlignment = eItemAlignment.Far;
			this.langRes1.SetLRSable(this.btnHelp, LRSOption.Yes);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Shortcuts.Add(eShortcut.F1);
			this.btnHelp.Tooltip = "Open the help file";
			this.btnHelp.ToolTipText = "Open the help file";
			//
			// VisNavForm
			//
			this.AutoScaleDimensions = new SizeF(96F, 96F);
			this.ClientSize = new Size(500, 449);
			this.Controls.Add(this.pnlMain);
			this.Controls.Add(this.RibbonMainC1);
			this.FormBorderStyle = FormBorderStyle.SizableToolWindow;
			this.FormType = FormC.eFormType.ToolFormResizable;
			this.hlpVisNav.SetHelpKeyword(this, "Visual_Navigation.htm");
			this.hlpVisNav.SetHelpNavigator(this, HelpNavigator.Topic);
			this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
			this.langRes1.SetLRSable(this, LRSOption.Yes);
			this.MinimumSize = new Size(500, 400);
			this.Name = "VisNavForm";
			this.hlpVisNav.SetShowHelp(this, true);
			this.ShowIcon = false;
			this.Text = "Visual navigation category";
			this.TopMost = true;
			((ISupportInitialize)(this.langRes1)).EndInit();
			this.grbEndCat.ResumeLayout(false);
			this.grbEndCat.PerformLayout();
			((ISupportInitialize)(this.pbxEndCat)).EndInit();
			this.grbParentCat.ResumeLayout(false);
			this.pnlMain.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		#region properties

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public EditReport Report
		{
			get { return er; }
			set { er = value; }
		}

		/// <summary>
		/// Joins parent and end with a dot. For example, parent "A.B" and end "C" give "A.B.C", and
		/// an empty parent gives just "C".
		/// </summary>
		public string VNC
		{
			get
			{
				string strVNC = txtVisNavCatParent.Text;
				if (Strings.Len(strVNC) > 0)
				{
					strVNC += ".";
				}
				strVNC += txtVisNavCatEnd.Text;
				return strVNC;
			}
		}

		#endregion
		#region methods

		/// <summary>
		/// Any failure while preparing the data is swallowed, so the dialog still opens. Returns
		/// true only when the dialog ends with OK.
		/// </summary>
		public bool SelectCat()
		{
			try
			{
				LoadData();
				// The parent is taken from the stream's current code, so the tree opens on the
				// node the stream already sits under.
				string strParentVNC = VisNavHelper.GetNodeParent(((SingleStream)(er.ss)).SH.strVisNavCat);
				VisNavSet.VisualNodeRow VNrow = repVisNav.GetNodeRowByVNC(strParentVNC);
				if (VNrow == null)
				{
					// A parent missing from the tree is added as a user node so it can be
					// selected.
					VNrow = repVisNav.AddUserNode(strParentVNC);
				}
				// Rebind must come before the selection, or a node just added would not be in the
				// bound tree.
				ctrVisNav.Rebind();
				ctrVisNav.SelectedVisualNode = VNrow;
			}
			catch (Exception) { }

			try
			{
				return (this.ShowDialog(this.Parent) == DialogResult.OK);
			}
			catch (Exception ex)
			{
				PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
			}
			return false;
		}

		public EDIT_MODE em = EDIT_MODE.EDIT_SMAP_NOCHAR;
		/// <summary>
		/// Fills the text fields only when the report has a stream. The navigation data is still
		/// bound without one, using the interface language.
		/// </summary>
		public void LoadData()
		{
			if (repVisNav == null)
				repVisNav = new EditVisNavReport(LocalLRS.Lang);

			if (er.ss != null)
			{
				SingleStream ss = (SingleStream)er.ss;
				txtCatSpec.Text = ss.LH().strEndCat;
				txtVisNavCatParent.Text = VisNavHelper.GetNodeParent(ss.SH.strVisNavCat);
				txtVisNavCatEnd.Text = VisNavHelper.GetNodeEnd(ss.SH.strVisNavCat);
				string imagePath = VisNavHelper.FindNodeImagePath(ss.SH.strVisNavCat, false);
				// When no image exists for the code, a preview extracted from the part file is
				// used instead.
				if (imagePath == null)
				{
					this.txtEndImage.Text = GetExtractPreview();
				}
				else
				{
					this.txtEndImage.Text = imagePath;
				}
				LoadImage();
				// The report is rebuilt for the stream's language after the fields are filled. The
				// old report is disposed first.
				if (repVisNav.LoadedLang != ss.nLangID)
				{
					repVisNav.Dispose();
					repVisNav = new EditVisNavReport(ss.nLangID);
				}
			}
			else if (repVisNav.LoadedLang != LocalLRS.Lang)
			{
				repVisNav.Dispose();
				repVisNav = new EditVisNavReport(LocalLRS.Lang);
			}
			repVisNav.DataSource = er.cats;
			ctrVisNav.DataSource = repVisNav;
		}

		public void SetMode(EDIT_MODE em, PART_TYPE pt)
		{
			this.em = em;
		}

		// Nothing to save
		public void SaveData() { }

		public void UpdateView() { }

		public bool Validate(PART_TYPE pt, LogMan lm)
		{
			return true;
		}

		private async void OnChangeImage()
		{
			string strFile = await VisNavHelper.BrowseForVisNavImageAsync(this.txtEndImage.Text, this);
			if (Strings.Len(strFile) > 0)
			{
				this.txtEndImage.Text = strFile;
				LoadImage();
			}
		}

		/// <summary>
		/// The syntax and user-node checks use the end text, but the existence check uses the full
		/// combined code. The user may accept an existing node by answering Yes.
		/// </summary>
		private bool CheckEnd(string evc)
		{
			if (!VisNavHelper.IsValidVNC(evc) || !VisNavHelper.IsUserNode(evc))
			{
				MsgBox.Create().Show(LocalLRS.GetStr("strInvalidUserNode", null, Language.English), System.Windows.Forms.MessageBoxIcon.Exclamation, LogMan.strApp);
				return false;
			}
			if (repVisNav.UserNodeExists(VNC) && MsgBox.Create().Show(LocalLRS.GetStr("strUserNodeAlreadyExist", null, Language.English), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation, LogMan.strApp) != DialogResult.Yes)
			{
				return false;
			}
			return true;
		}

		public bool ReloadOnSwitch
		{
			get { return false; }
		}

		public void ShowInfo() { }

		public bool CanShowInfo()
		{
			return false;
		}

		public override void Localize(ILRS Lrs)
		{
			langRes1.CallInEndInit = true;
			langRes1.EndInit();
		}

		#endregion
		// EventHandlers
		#region Events


		private void btnOK_Click(System.Object sender, System.EventArgs e)
		{
			SingleStream ss = (SingleStream)er.ss;
			if (ss != null)
			{
				string strNewVNC = ss.SH.strVisNavCat;
				// An unchanged code skips CheckEnd, so reopening and confirming an existing
				// category does not trigger the already-exists prompt.
				if (strNewVNC != VNC)
				{
					if (!CheckEnd(txtVisNavCatEnd.Text))
					{
						return;
					}
					strNewVNC = VNC;
				}

				// Change bitmap in catalog
				if (!VisNavHelper.ChangeImage(this.txtEndImage.Text, strNewVNC, false))
				{
					return;
				}
				ss.SH.strVisNavCat = strNewVNC;
			}

			// Save user nodes
			repVisNav.SaveAllUserNodes();

			// Setting DialogResult ends the modal loop in SelectCat with OK. The header-changed
			// notice follows the hide.
			DialogResult = DialogResult.OK;
			this.Hide();
			er.OnHeaderChanged();
		}

		private void btnCancel_Click(System.Object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
			this.Hide();
		}

		void frmCategory_Load(object sender, System.EventArgs e)
		{
			ctrVisNav.Focus();
		}

		void frmCategory_Closing(object sender, System.ComponentModel.CancelEventArgs e) { }

		private void btnEndImage_Click(System.Object sender, System.EventArgs e)
		{
			OnChangeImage();
		}
		#endregion

		private void ctrVisNav_SelectedVisualNodeChanged(object sender, EventArgs e)
		{
			txtVisNavCatParent.Text = ctrVisNav.SelectedNodeVNC;
			// OK stays disabled until a node is selected.
			btnOK.Enabled = (ctrVisNav.SelectedVisualNode != null);
		}

		private void txtVisNavCatParent_TextChanged(object sender, EventArgs e)
		{
			// Returning to the stream's original parent restores its original end part. Any other
			// parent gets a newly generated end node code.
			if (er.ss != null && VisNavHelper.GetNodeParent(((SingleStream)(er.ss)).SH.strVisNavCat) == txtVisNavCatParent.Text)
			{
				txtVisNavCatEnd.Text = VisNavHelper.GetNodeEnd(((SingleStream)(er.ss)).SH.strVisNavCat);
			}
			else
			{
				txtVisNavCatEnd.Text = VisNavHelper.NewEndUserNode(txtVisNavCatParent.Text);
			}
		}


		/// <summary>
		/// Errors while releasing the bitmap are swallowed.
		/// </summary>
		private void DisposeImage()
		{
			if (pbxEndCat.Image != null)
			{
				try
				{
					pbxEndCat.Image.Dispose();
					pbxEndCat.Image = null;
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// A missing file falls back to the template image, so the box always gets a bitmap read
		/// from disk.
		/// </summary>
		private void LoadImage()
		{
			if (FileServer.FileExists(this.txtEndImage.Text))
			{
				pbxEndCat.Image = FileServer.ReadBitmap(this.txtEndImage.Text);
			}
			else
			{
				pbxEndCat.Image = FileServer.ReadBitmap(VisNavHelper.ImageTemplatePath);
			}
		}

		/// <summary>
		/// Writes the preview to a fixed temp file name, which each call overwrites. Any failure
		/// yields the template path instead, so callers always get a path.
		/// </summary>
		protected virtual string GetExtractPreview()
		{
			try
			{
				System.Drawing.Bitmap bmp = AlleVia.SMAP.Base.Utils.ExtractPreview(this.er.strFilePath, 0, 0);
				string strPath = FileServer.BuildPath(FileServer.GetTempDirectory(), "VisNavPreview.png");
				FileServer.WriteBitmap(bmp, strPath, ImageFormat.Png);
				bmp.Dispose();
				return strPath;
			}
			catch (Exception)
			{
				return VisNavHelper.ImageTemplatePath;
			}
		}

		/// <summary>
		/// Double-clicking the thumbnail resets it to the preview taken from the part file.
		/// </summary>
		private void pbxEndCat_DoubleClick(object sender, EventArgs e)
		{
			try
			{
				this.txtEndImage.Text = GetExtractPreview();
				LoadImage();
			}
			catch (Exception ex)
			{
				PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
			}
		}


	}
}
