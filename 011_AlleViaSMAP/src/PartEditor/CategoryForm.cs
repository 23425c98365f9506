/*
 * A modal dialog for choosing a part's category from a tree; the user can also add, rename and
 * delete categories, set a norm and edit a specification. SelectCat preselects the node that
 * matches the current stream header and shows the dialog. Tree events then fill the form fields
 * and the per-language collections colCatPath and colCatSpec. btnOK_Click copies those values,
 * plus norm, catalog, GUID, navigation and part version, into the header of the stream in Report.
 * bCodeChange is set while code fills the fields, so the change handlers do not write those values
 * back to the node.
 */
#pragma warning disable 436
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Controls;
using System;
using System.Windows.Forms;
using System.ComponentModel;
using AlleVia.Common.UserInterfaces.Controls;
using DevComponents.DotNetBar;
using AlleVia.SMAP.Document;
using Microsoft.VisualBasic;



namespace AlleVia.SMAP.PartEditor
{
	#region Category Form Class
	
	  /// <summary>
	  /// Acts as an I_EditControl over the EditReport set through Report. btnOK_Click reads it
	  /// without a null check, so Report must be assigned before the dialog is confirmed.
	  /// </summary>
	  internal class CategoryForm : FormC, I_EditControl
	  {
		#region Constructor

		  public CategoryForm() : base()
		  {

			  //This call is required by the Windows Form Designer.
			  InitializeComponent();
			  // Toolbar buttons and context menu items are bound to the same three CommandC
			  // objects, so these handlers serve both, and enabling a command affects both.
			  cmdDeleteCat.Executed += ctmDelete_Click;
			  cmdRenameCat.Executed += ctmEdit_Click;
			  cmdNewCat.Executed += ctmAdd_Click;

			  this.Closing += this.frmCategory_Closing;
			  this.Load += this.frmCategory_Load;
			  this.btnCancel.Click += this.btnCancel_Click;
			  this.btnOK.Click += this.btnOK_Click;
			  this.tvwCat.ParentCategorySelected += this.tvwCat_ParentCategorySelected;
			  this.tvwCat.EndCategorySelected += this.tvwCat_EndCategorySelected;
			  this.tvwCat.BeforeLabelEdit += this.tvwCat_BeforeLabelEdit;
			  this.tvwCat.AfterLabelEdit += this.tvwCat_AfterLabelEdit;
			  this.tvwCat.NoNodeSelected += this.tvwCat_NoNodeSelected;
			  this.tvwCat.MouseUp += this.tvwCat_MouseUp;
			  this.tvwCat.SelectedBranchVerChanged += this.tvwCat_SelectedNodeChanged;
			  this.cmbNorm.SelectedIndexChanged += this.cmbNorm_SelectedIndexChanged;
			  this.txtSpecification.TextChanged += this.txtSpecification_TextChanged;

			  if(!this.DesignMode)
			  {
				  Initialize(LocalLRS.CreateILRSx(), BaseSettings.SettingsManagerRoaming, Settings.CreateHelpSettings("PartEditor", null));

				  this.btnHelp.Image = Base.Resources._16_Help.ToBitmap();
				  this.btnHelp.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.Controls","btnHelp.Tooltip","#Help tooltip"];

				  this.btnHelp.Click +=
					  delegate(object sender, EventArgs e)
					  {
						  System.Windows.Forms.Help.ShowHelp(this, this.HelpNamespace, this.HelpKeyword);
					  };

				  // Adds 23 entries for NORM_ID values 0 to 22, so a combo index equals its
				  // NORM_ID value. tvwCat_EndCategorySelected, cmbNorm_SelectedIndexChanged and
				  // btnOK_Click rely on this when casting between the two.
				  for(int i = 0; i <= 22; i++)
				  {
					  this.cmbNorm.Items.Add(General.NormToString((NORM_ID) i));
				  }
				  this.cmbNorm.SelectedIndex = 0;

			  	  this.TopMost = this.FindForm().TopMost;

			  	  // Attaches cmCats as the tree's context menu.
			  	  contMenuContainer.SetContextMenuEx(this.tvwCat,this.cmCats);
			  }
		  }

		//Form overrides dispose to clean up the component list.
		  protected override void Dispose(bool disposing)
		  {
			  if (disposing && components != null)
			  {
				  components.Dispose();
			  }
			  base.Dispose(disposing);
		  }

		#endregion

		#region Windows Form Designer generated code
		// Required by the Windows Form Designer
		  private System.ComponentModel.IContainer components;

		  internal ButtonC btnOK;
		  internal ButtonC btnCancel;
		  internal GroupBoxC grbDBCategories;
		  internal LabelC lblSpecification;
		  internal TextBoxC txtSpecification;
		  internal CatViewer tvwCat;
		  internal LabelC lblNorm;
		  internal ComboC cmbNorm;
		  internal System.Windows.Forms.ImageList imlCat;
		  internal System.Windows.Forms.ToolTip ttp;
		  internal LabelC Label1;
		  private CatDictReport repCat;
		  private AlleVia.Common.LangRes langRes1;
		  internal HelpProvider hlpCat;
		  internal AbsolutePanelC pnlMain;
		  private Microsoft.VisualBasic.Collection colCatPath;
		  private Microsoft.VisualBasic.Collection colCatSpec;

			/// <summary>
			/// Counts generated category names for the form's lifetime; it is never reset, so
			/// numbering continues across additions.
			/// </summary>
			int nNewNodes = 0;
			/// <summary>
			/// While true, txtSpecification_TextChanged and cmbNorm_SelectedIndexChanged ignore
			/// changes, because code rather than the user is filling the fields.
			/// </summary>
			bool bCodeChange = false;
			CATALOG_ID nCatalogID = 0;
			string guidCat = Guids.EMPTY_GUID;
			int id_cat;
			/// <summary>
			/// Holds -1 for nodes with a Tag, meaning the header's version is kept, or a node's own
			/// part version otherwise.
			/// </summary>
			int nPartVer;
			string strVNC;
			/// <summary>
			/// bDelete and bAdd save the enabled state of Delete and New while a label edit is
			/// open, so AfterLabelEdit can restore it.
			/// </summary>
			bool bDelete;
			bool bAdd;
			bool bNew;
			/// <summary>
			/// Cleared by a mouse-up over empty space; tvwCat_SelectedNodeChanged then forces the
			/// selection back to null.
			/// </summary>
			bool bNodeSelected = true;
			[System.ComponentModel.BrowsableAttribute(false), System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]public EditReport Report
			{
				get
				{
					return er;
				}
				set
				{
					er = value;
				}
			}
			CatNode lastEdited;
			protected EditReport er;
			/// <summary>
			/// Passed to er.SetMode on OK. It becomes EDIT_SMAP_EDITEMPTY for nodes with a Tag and
			/// EDIT_SMAP_NOCHAR otherwise.
			/// </summary>
			public EDIT_MODE em = EDIT_MODE.EDIT_SMAP_NOCHAR;
			internal ContextMenuContainerC contMenuContainer;
			internal ButtonItemC cmCats;
			internal ButtonItemC mitNewCat;
			internal ButtonItemC mitRenameCat;
			internal ButtonItemC mitDeleteCat;
			internal RibbonMainC RibbonMainC1;
			private ToolStripMenuItemC btnHelp;
			internal ToolBarC tlbCatProp;
			internal ButtonItemC btnNewCat;
			internal CommandC cmdNewCat;
			internal ButtonItemC btnRenameCat;
			private CommandC cmdRenameCat;
			internal ButtonItemC btnDeleteCat;
			private CommandC cmdDeleteCat;
        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough]private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CategoryForm));
			this.langRes1 = new AlleVia.Common.LangRes(this.components);
			this.btnOK = new ButtonC();
			this.btnCancel = new ButtonC();
			this.grbDBCategories = new GroupBoxC();
			this.tlbCatProp = new ToolBarC();
			this.btnNewCat = new ButtonItemC();
			this.cmdNewCat = new CommandC(this.components);
			this.btnRenameCat = new ButtonItemC();
			this.cmdRenameCat = new CommandC(this.components);
			this.btnDeleteCat = new ButtonItemC();
			this.cmdDeleteCat = new CommandC(this.components);
			this.Label1 = new LabelC();
			this.tvwCat = new AlleVia.SMAP.Controls.CatViewer();
			this.repCat = new CatDictReport(this.components);
			this.imlCat = new System.Windows.Forms.ImageList(this.components);
			this.lblSpecification = new LabelC();
			this.txtSpecification = new TextBoxC();
			this.lblNorm = new LabelC();
			this.cmbNorm = new ComboC();
			this.ttp = new System.Windows.Forms.ToolTip(this.components);
			this.hlpCat = new System.Windows.Forms.HelpProvider();
			this.pnlMain = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
			this.RibbonMainC1 = new AlleVia.Common.UserInterfaces.Controls.RibbonMainC();
			this.btnHelp = new AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC();
			this.contMenuContainer = new AlleVia.Common.UserInterfaces.Controls.ContextMenuContainerC();
			this.cmCats = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
			this.mitNewCat = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
			this.mitRenameCat = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
			this.mitDeleteCat = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
			this.langRes1.BeginInit();
			this.grbDBCategories.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.tlbCatProp)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cmdNewCat)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cmdRenameCat)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cmdDeleteCat)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.repCat)).BeginInit();
			this.pnlMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.contMenuContainer)).BeginInit();
			this.SuspendLayout();
			// 
			// langRes1
			// 
			this.langRes1.SetLRSable(this.vlValidator, AlleVia.Common.LRSOption.True);
			this.langRes1.ControlClass = "CategoryForm";
			this.langRes1.Namespace = "";
			this.langRes1.Parent = this;
			// 
			// btnOK
			// 
			this.btnOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom|System.Windows.Forms.AnchorStyles.Right));
			this.btnOK.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnOK.Enabled = false;
			this.btnOK.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.btnOK.Location = new System.Drawing.Point(13, 350);
			this.langRes1.SetLRSable(this.btnOK, AlleVia.Common.LRSOption.True);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(128, 28);
			this.btnOK.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.btnOK.TabIndex = 6;
			this.btnOK.Text = "OK";
			// 
			// btnCancel
			// 
			this.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom|System.Windows.Forms.AnchorStyles.Right));
			this.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnCancel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.btnCancel.Location = new System.Drawing.Point(155, 350);
			this.langRes1.SetLRSable(this.btnCancel, AlleVia.Common.LRSOption.True);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(128, 28);
			this.btnCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.btnCancel.TabIndex = 5;
			this.btnCancel.Text = "Cancel";
			// 
			// grbDBCategories
			// 
			this.grbDBCategories.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.grbDBCategories.BackColor = System.Drawing.Color.Transparent;
            this.grbDBCategories.Controls.Add(this.tlbCatProp);
            this.grbDBCategories.Controls.Add(this.Label1);
			this.grbDBCategories.Controls.Add(this.tvwCat);
			this.grbDBCategories.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.grbDBCategories.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.grbDBCategories.ForeColor = System.Drawing.Color.Black;
			this.grbDBCategories.Location = new System.Drawing.Point(5, 3);
			this.langRes1.SetLRSable(this.grbDBCategories, AlleVia.Common.LRSOption.True);
			this.grbDBCategories.Name = "grbDBCategories";
			this.grbDBCategories.Size = new System.Drawing.Size(286, 243);
			this.grbDBCategories.TabIndex = 0;
			this.grbDBCategories.TabStop = false;
			this.grbDBCategories.Text = "Database categories";
			// 
			// tlbCatProp
			// 
			this.tlbCatProp.AccessibleDescription = "DotNetBar Bar (tlbCatProp)";
			this.tlbCatProp.AccessibleName = "DotNetBar Bar";
			this.tlbCatProp.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
			this.tlbCatProp.AntiAlias = true;
			this.tlbCatProp.AutoHideTabTextAlwaysVisible = true;
			this.tlbCatProp.BackColor = System.Drawing.Color.Transparent;
			this.tlbCatProp.Dock = System.Windows.Forms.DockStyle.Top;
			this.tlbCatProp.EqualButtonSize = true;
			this.tlbCatProp.Font = new System.Drawing.Font("Tahoma", 9F);
			this.tlbCatProp.IsMaximized = false;
			this.tlbCatProp.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
			this.btnNewCat,
			this.btnRenameCat,
			this.btnDeleteCat});
			this.tlbCatProp.Location = new System.Drawing.Point(3, 17);
			this.langRes1.SetLRSable(this.tlbCatProp, AlleVia.Common.LRSOption.True);
			this.tlbCatProp.Name = "tlbCatProp";
			this.tlbCatProp.Size = new System.Drawing.Size(280, 35);
			this.tlbCatProp.Stretch = true;
			this.tlbCatProp.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.tlbCatProp.TabIndex = 24;
			this.tlbCatProp.TabStop = false;
			// 
			// btnNewCat
			// 
			this.btnNewCat.Command = this.cmdNewCat;
			this.btnNewCat.Icon = ((System.Drawing.Icon)(resources.GetObject("btnNewCat.Icon")));
			this.btnNewCat.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
			this.btnNewCat.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
			this.langRes1.SetLRSable(this.btnNewCat, AlleVia.Common.LRSOption.True);
			this.btnNewCat.Name = "btnNewCat";
			this.btnNewCat.SubItemsExpandWidth = 14;
			this.btnNewCat.Tooltip = "#";
			// 
			// cmdNewCat
			// 
			this.langRes1.SetLRSable(this.cmdNewCat, AlleVia.Common.LRSOption.True);
			this.cmdNewCat.Name = "cmdNewCat";
			this.cmdNewCat.Shortcut = DevComponents.DotNetBar.eShortcut.ShiftIns;
			this.cmdNewCat.Text = "";
			this.cmdNewCat.Visible = true;
			// 
			// btnRenameCat
			// 
			this.btnRenameCat.Command = this.cmdRenameCat;
			this.btnRenameCat.Icon = ((System.Drawing.Icon)(resources.GetObject("btnRenameCat.Icon")));
			this.btnRenameCat.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
			this.btnRenameCat.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
			this.langRes1.SetLRSable(this.btnRenameCat, AlleVia.Common.LRSOption.True);
			this.btnRenameCat.Name = "btnRenameCat";
			this.btnRenameCat.SubItemsExpandWidth = 14;
			this.btnRenameCat.Tooltip = "#";
			// 
			// cmdRenameCat
			// 
			this.cmdRenameCat.Enabled = false;
			this.langRes1.SetLRSable(this.cmdRenameCat, AlleVia.Common.LRSOption.True);
			this.cmdRenameCat.Name = "cmdRenameCat";
			this.cmdRenameCat.Shortcut = DevComponents.DotNetBar.eShortcut.F2;
			this.cmdRenameCat.Text = "";
			this.cmdRenameCat.Visible = true;
			// 
			// btnDeleteCat
			// 
			this.btnDeleteCat.Command = this.cmdDeleteCat;
			this.btnDeleteCat.Icon = ((System.Drawing.Icon)(resources.GetObject("btnDeleteCat.Icon")));
			this.btnDeleteCat.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
			this.btnDeleteCat.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
			this.langRes1.SetLRSable(this.btnDeleteCat, AlleVia.Common.LRSOption.True);
			this.btnDeleteCat.Name = "btnDeleteCat";
			this.btnDeleteCat.SubItemsExpandWidth = 14;
			this.btnDeleteCat.Tooltip = "#";
			// 
			// cmdDeleteCat
			// 
			this.cmdDeleteCat.Enabled = false;
			this.langRes1.SetLRSable(this.cmdDeleteCat, AlleVia.Common.LRSOption.True);
			this.cmdDeleteCat.Name = "cmdDeleteCat";
			this.cmdDeleteCat.Shortcut = DevComponents.DotNetBar.eShortcut.ShiftDel;
			this.cmdDeleteCat.Text = "";
			this.cmdDeleteCat.Visible = true;
			// 
			// Label1
			// 
			this.Label1.BackColor = System.Drawing.Color.Transparent;
			this.Label1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.Label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.Label1.Location = new System.Drawing.Point(5, 15);
			this.langRes1.SetLRSable(this.Label1, AlleVia.Common.LRSOption.True);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(0, 0);
			this.Label1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.Label1.TabIndex = 0;
			// 
			// tvwCat
			// 
			this.tvwCat.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tvwCat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.tvwCat.Datasource_NEW = this.repCat;
			this.tvwCat.HideSelection = false;
			this.tvwCat.Location = new System.Drawing.Point(8, 53);
			this.langRes1.SetLRSable(this.tvwCat, AlleVia.Common.LRSOption.True);
			this.tvwCat.Name = "tvwCat";
			this.tvwCat.SaveFileName = null;
			this.tvwCat.Size = new System.Drawing.Size(270, 182);
			this.tvwCat.TabIndex = 1;
			// 
			// repCat
			// 
			this.langRes1.SetLRSable(this.repCat, AlleVia.Common.LRSOption.True);
			// 
			// imlCat
			// 
			this.imlCat.Images.AddRange(new System.Drawing.Image[] { new System.Drawing.Bitmap(16, 16), new System.Drawing.Bitmap(16, 16), new System.Drawing.Bitmap(16, 16) });
			this.langRes1.SetLRSable(this.imlCat, AlleVia.Common.LRSOption.True);
			this.imlCat.TransparentColor = System.Drawing.Color.Transparent;
			this.imlCat.Images.SetKeyName(0, "Category.ico");
			this.imlCat.Images.SetKeyName(1, "RenameCategory.ico");
			this.imlCat.Images.SetKeyName(2, "DeleteCategory.ico");
			// 
			// lblSpecification
			// 
			this.lblSpecification.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.lblSpecification.BackColor = System.Drawing.Color.Transparent;
			this.lblSpecification.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblSpecification.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.lblSpecification.Location = new System.Drawing.Point(17, 254);
			this.langRes1.SetLRSable(this.lblSpecification, AlleVia.Common.LRSOption.True);
			this.lblSpecification.Name = "lblSpecification";
			this.lblSpecification.Size = new System.Drawing.Size(67, 16);
			this.lblSpecification.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblSpecification.TabIndex = 1;
			this.lblSpecification.Text = "Specification:";
			// 
			// txtSpecification
			// 
			this.txtSpecification.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtSpecification.BackColor = System.Drawing.Color.White;
			this.txtSpecification.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.txtSpecification.DisabledBackColor = System.Drawing.Color.White;
			this.txtSpecification.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.txtSpecification.ForeColor = System.Drawing.Color.Black;
			this.txtSpecification.Location = new System.Drawing.Point(17, 270);
			this.langRes1.SetLRSable(this.txtSpecification, AlleVia.Common.LRSOption.Dynamic);
			this.txtSpecification.Name = "txtSpecification";
			this.txtSpecification.ReadOnly = true;
			this.txtSpecification.Size = new System.Drawing.Size(262, 15);
			this.txtSpecification.TabIndex = 2;
			// 
			// lblNorm
			// 
			this.lblNorm.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.lblNorm.BackColor = System.Drawing.Color.Transparent;
			this.lblNorm.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblNorm.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.lblNorm.Location = new System.Drawing.Point(17, 298);
			this.langRes1.SetLRSable(this.lblNorm, AlleVia.Common.LRSOption.True);
			this.lblNorm.Name = "lblNorm";
			this.lblNorm.Size = new System.Drawing.Size(33, 16);
			this.lblNorm.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblNorm.TabIndex = 3;
			this.lblNorm.Text = "Norm:";
			// 
			// cmbNorm
			// 
			this.cmbNorm.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cmbNorm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbNorm.Enabled = false;
			this.cmbNorm.FlatStyle = System.Windows.Forms.FlatStyle.Standard;
			this.cmbNorm.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.cmbNorm.ForeColor = System.Drawing.Color.Black;
			this.cmbNorm.Location = new System.Drawing.Point(17, 314);
			this.langRes1.SetLRSable(this.cmbNorm, AlleVia.Common.LRSOption.False);
			this.cmbNorm.Name = "cmbNorm";
			this.cmbNorm.Size = new System.Drawing.Size(262, 21);
			this.cmbNorm.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbNorm.TabIndex = 4;
			// 
			// ttp
			// 
			this.langRes1.SetLRSable(this.ttp, AlleVia.Common.LRSOption.True);
			// 
			// hlpCat
			// 
			this.langRes1.SetLRSable(this.hlpCat, AlleVia.Common.LRSOption.True);
			// 
			// pnlMain
			// 
			this.pnlMain.CanvasColor = System.Drawing.SystemColors.Control;
			this.pnlMain.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.pnlMain.Controls.Add(this.cmbNorm);
			this.pnlMain.Controls.Add(this.grbDBCategories);
			this.pnlMain.Controls.Add(this.lblNorm);
			this.pnlMain.Controls.Add(this.btnCancel);
			this.pnlMain.Controls.Add(this.lblSpecification);
			this.pnlMain.Controls.Add(this.btnOK);
			this.pnlMain.Controls.Add(this.txtSpecification);
			this.pnlMain.DisabledBackColor = System.Drawing.Color.Empty;
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMain.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.pnlMain.Location = new System.Drawing.Point(5, 53);
			this.langRes1.SetLRSable(this.pnlMain, AlleVia.Common.LRSOption.False);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(294, 392);
			this.pnlMain.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.pnlMain.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.pnlMain.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.pnlMain.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
			this.pnlMain.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.pnlMain.Style.GradientAngle = 90;
			this.pnlMain.TabIndex = 0;
			this.pnlMain.Text = "AbsolutePanelC1";
			// 
			// RibbonMainC1
			// 
			this.RibbonMainC1.AutoExpand = false;
			this.RibbonMainC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
			this.RibbonMainC1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.RibbonMainC1.CanCustomize = false;
			this.RibbonMainC1.CaptionHeight = 26;
			this.RibbonMainC1.CaptionVisible = true;
			this.RibbonMainC1.Dock = System.Windows.Forms.DockStyle.Top;
			this.RibbonMainC1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.RibbonMainC1.ForeColor = System.Drawing.Color.Black;
			this.RibbonMainC1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnHelp});
			this.RibbonMainC1.KeyTipsFont = new System.Drawing.Font("Tahoma", 7F);
            this.RibbonMainC1.Location = new System.Drawing.Point(5, 1);
			this.langRes1.SetLRSable(this.RibbonMainC1, AlleVia.Common.LRSOption.False);
			this.RibbonMainC1.Name = "RibbonMainC1";
			this.RibbonMainC1.Size = new System.Drawing.Size(294, 52);
			this.RibbonMainC1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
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
			this.btnHelp.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
			this.btnHelp.ImageFixedSize = new System.Drawing.Size(16, 16);
			this.btnHelp.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
			this.langRes1.SetLRSable(this.btnHelp, AlleVia.Common.LRSOption.False);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.F1);
			this.btnHelp.Tooltip = "Open the help file";
			this.btnHelp.ToolTipText = "Open the help file";
			// 
			// contMenuContainer
			// 
			this.contMenuContainer.AntiAlias = true;
			this.contMenuContainer.Font = new System.Drawing.Font("Tahoma", 9F);
			this.contMenuContainer.IsMaximized = false;
			this.contMenuContainer.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
			this.cmCats});
			this.contMenuContainer.Location = new System.Drawing.Point(30, 213);
			this.langRes1.SetLRSable(this.contMenuContainer, AlleVia.Common.LRSOption.True);
			this.contMenuContainer.Name = "contMenuContainer";
			this.contMenuContainer.Size = new System.Drawing.Size(245, 27);
			this.contMenuContainer.Stretch = true;
			this.contMenuContainer.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.contMenuContainer.TabIndex = 25;
			this.contMenuContainer.TabStop = false;
			this.contMenuContainer.Text = "ContextMenuContainerC1";
			// 
			// cmCats
			// 
			this.cmCats.AutoExpandOnClick = true;
			this.langRes1.SetLRSable(this.cmCats, AlleVia.Common.LRSOption.True);
			this.cmCats.Name = "cmCats";
			this.cmCats.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
			this.mitNewCat,
			this.mitRenameCat,
			this.mitDeleteCat});
			// 
			// mitNewCat
			// 
			this.mitNewCat.Command = this.cmdNewCat;
			this.mitNewCat.ImageFixedSize = new System.Drawing.Size(16, 16);
			this.mitNewCat.ImageSmall = ((System.Drawing.Image)(resources.GetObject("mitNewCat.ImageSmall")));
			this.langRes1.SetLRSable(this.mitNewCat, AlleVia.Common.LRSOption.True);
			this.mitNewCat.Name = "mitNewCat";
			this.mitNewCat.Text = "#";
			// 
			// mitRenameCat
			// 
			this.mitRenameCat.Command = this.cmdRenameCat;
			this.mitRenameCat.ImageFixedSize = new System.Drawing.Size(16, 16);
			this.mitRenameCat.ImageSmall = ((System.Drawing.Image)(resources.GetObject("mitRenameCat.ImageSmall")));
			this.langRes1.SetLRSable(this.mitRenameCat, AlleVia.Common.LRSOption.True);
			this.mitRenameCat.Name = "mitRenameCat";
			this.mitRenameCat.Text = "#";
			// 
			// mitDeleteCat
			// 
			this.mitDeleteCat.Command = this.cmdDeleteCat;
			this.mitDeleteCat.ImageFixedSize = new System.Drawing.Size(16, 16);
			this.mitDeleteCat.ImageSmall = ((System.Drawing.Image)(resources.GetObject("mitDeleteCat.ImageSmall")));
			this.langRes1.SetLRSable(this.mitDeleteCat, AlleVia.Common.LRSOption.True);
			this.mitDeleteCat.Name = "mitDeleteCat";
			this.mitDeleteCat.Text = "#";
			// 
			// CategoryForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.ClientSize = new System.Drawing.Size(304, 450);
			this.Controls.Add(this.contMenuContainer);
			this.Controls.Add(this.pnlMain);
			this.Controls.Add(this.RibbonMainC1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.FormType = AlleVia.Common.UserInterfaces.Controls.FormC.eFormType.ToolFormResizable;
			this.hlpCat.SetHelpKeyword(this, "Categorizing.htm");
			this.hlpCat.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.LRSable = AlleVia.Common.LRSOption.True;
			this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.True);
			this.MinimumSize = new System.Drawing.Size(304, 450);
			this.Name = "CategoryForm";
			this.hlpCat.SetShowHelp(this, true);
			this.ShowIcon = false;
			this.Text = "Category";
			this.TopMost = true;
			this.langRes1.EndInit();
			this.grbDBCategories.ResumeLayout(false);
			this.grbDBCategories.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.tlbCatProp)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cmdNewCat)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cmdRenameCat)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cmdDeleteCat)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.repCat)).EndInit();
			this.pnlMain.ResumeLayout(false);
			this.pnlMain.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.contMenuContainer)).EndInit();
			this.ResumeLayout(false);

		}

		#endregion
		#region Methodes

		/// <summary>
		/// Copies catalog, norm, part version and navigation category from the current stream
		/// header into a node, so nodes not taken from er.cats carry the header's values. It does
		/// nothing while no stream exists.
		/// </summary>
		private void SetNodeByHeader(CatNode n)
		{
			if (this.er.ss == null)
			{
				return ;
			}
			AlleVia.Common.Streams.StreamHeader h = this.er.ss.SH;
			n.Catalog = h.nCatalogID;
			n.Norm = h.nNormID;
			n.nPartVersion = h.PartVersion.ToInteger();
			n.VNC = h.strVisNavCat;
		}

		/// <summary>
		/// Preselects the node for the stored category path and shows the dialog modally, returning
		/// true only on OK. A node with a negative ID is not taken from er.cats. It is filled from
		/// the header and passed to the selection handler directly, so the fields show the stored
		/// values.
		/// </summary>
		public bool SelectCat()
		{
			try
			{
				if (this.er.ss != null)
				{
					var n = this.tvwCat.SelectNode(FileServer.TrimSlash(this.er.ss.LH().strCatPath), true);
					if (n != null)
					{
						if (n.ID < 0)
						{
							SetNodeByHeader(n);
							n.catGUID = this.er.ss.SH.guidCat;
							n.Specification = this.er.ss.LH().strCatSpec;
							this.tvwCat_EndCategorySelected(n);
						}
					}
				}
				else
				{
					try
					{
						// With no stream, the first root is selected; on an empty tree the indexer
						// throws and the selection is cleared instead.
						this.tvwCat.SelectedNode = (CatNode) this.tvwCat.Nodes[0];
					}
					catch (Exception)
					{
						this.tvwCat.SelectedNode = null;
					}
				}
			}
			catch (Exception)
			{
			}

			try
			{
				this.tvwCat.Visible = true;
				// btnOK_Click sets DialogResult to OK, which ends ShowDialog here. Any exception
				// is logged and false is returned.
				return this.ShowDialog(Parent) == System.Windows.Forms.DialogResult.OK;
			}
			catch (Exception ex)
			{
				(PartEditorApp.lm).Log(ex);
			}

			return false;
		}

		/// <summary>
		/// Picks the first name "&lt;strNewCategory&gt; n" that no sibling already uses, ignoring
		/// case. For example, if nNewNodes is 0 and a sibling is named "... 1", the first try
		/// collides and the name ends in 2. A null parent adds the node at root level.
		/// </summary>
		private void AddCategory(CatNode ParentNode)
		{
			try
			{
				string s = null;
				bool e = false;

				do
				{
					this.nNewNodes += 1;
					s = LocalLRS.GetStr("strNewCategory", null) + " " + this.nNewNodes.ToString();
					e = false;

					System.Windows.Forms.TreeNodeCollection cn = null;
					if (ParentNode == null)
					{
						cn = this.tvwCat.Nodes;
					}
					else
					{
						cn = ParentNode.Nodes;
					}

					foreach (CatNode n in cn)
					{
						if (n.Text.ToUpper() == s.ToUpper())
						{
							e = true;
							break;
						}
					}
				} while (e);

				// ID -1 marks a node not taken from er.cats, so tvwCat_EndCategorySelected reads
				// its FullPath and Specification instead of looking it up in er.cats.
				var nNode = new CatNode(s, "", -1, Guids.EMPTY_GUID, 0, 0, 0);
				nNode.IsNewCreated = true;
				SetNodeByHeader(nNode);
				if (ParentNode == null)
				{
					this.tvwCat.Nodes.Add(nNode);
				}
				else
				{
					ParentNode.Nodes.Add(nNode);
					// The parent now has a child, so its own specification is cleared.
					ParentNode.Specification = "";
				}
				this.tvwCat.Refresh();
				this.tvwCat.SelectedNode = nNode;
				// Opens the label editor right away, so the generated name can be replaced.
				this.EditCategory(nNode);
			}
			catch (Exception ex)
			{
                (PartEditorApp.lm).Log(Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "peCannotAddCategory", "#<peCannotAddCategory>"] + "\r\n\r\n[" + ex.ToString() + "]", MsgBoxStyle.Exclamation);
			}
		}

		private void DeleteCategory(System.Windows.Forms.TreeNode Node)
		{
			if (Node == null)
			{
				return ;
			}

			try
			{
				// After removal, UpdateView resets the fields to whatever selection remains, or to
				// the no-selection state.
				this.tvwCat.Nodes.Remove(Node);

				this.UpdateView();
			}
			catch (Exception ex)
			{
                (PartEditorApp.lm).Log(Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "peCannotDeleteCategory", "#<peCannotDeleteCategory>"] + "\r\n\r\n[" + ex.ToString() + "]", MsgBoxStyle.Exclamation);
			}
		}

		private void EditCategory(System.Windows.Forms.TreeNode Node)
		{
			if (Node == null)
			{
				return ;
			}
			try
			{
				// Label editing is switched on only on request; tvwCat_AfterLabelEdit switches it
				// off again after an accepted name.
				this.tvwCat.LabelEdit = true;
				Node.BeginEdit();
			}
			catch (Exception ex)
			{
                (PartEditorApp.lm).Log(Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "peCannotEditCategory", "#<peCannotEditCategory>"] + "\r\n\r\n[" + ex.ToString() + "]", MsgBoxStyle.Exclamation);
			}
		}

		#endregion
		#region Eventhandlers

		private void frmCategory_Load(object sender, EventArgs e)
		{
			this.tvwCat.Focus();
		}

		private void frmCategory_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
		}

		/// <summary>
		/// Parent categories cannot be chosen: OK is disabled, and the fields are reset under
		/// bCodeChange so the reset is not written to a node. Only New stays available. cnode is
		/// unused, so null is allowed, as tvwCat_NoNodeSelected passes.
		/// </summary>
		private void tvwCat_ParentCategorySelected(CatNode cnode)
		{
			this.btnOK.Enabled = false;
			this.bCodeChange = true;
			this.txtSpecification.Text = "";
			this.cmbNorm.SelectedIndex = 0;
			this.txtSpecification.ReadOnly = true;
			this.cmbNorm.Enabled = false;
			this.bCodeChange = false;
			cmdRenameCat.Enabled = false;
			cmdDeleteCat.Enabled = false;
			cmdNewCat.Enabled = true;
		}

		/// <summary>
		/// Loads a leaf category into the form. For a category from er.cats (ID &gt;= 0), the
		/// multilanguage text is loaded. Each supported language adds its branch under the language
		/// name and its specification under "@" plus the language name. Other nodes give only the
		/// loaded language's entries.
		/// </summary>
		private void tvwCat_EndCategorySelected(CatNode cnode)
		{
			try
			{
				if (this.er == null || this.er.cats == null)
				{
					return ;
				}
				this.btnOK.Enabled = true;
				CatNode n = cnode;
				this.bCodeChange = true;

				this.colCatPath = new Microsoft.VisualBasic.Collection();
				this.colCatSpec = new Microsoft.VisualBasic.Collection();
				bool e;
				if (cnode.ID >= 0)
				{
                    Category c = (Category)this.er.cats[cnode.ID];
					c.GetML();
					foreach (Language l in Settings.SupportedLanguages)
					{
						c.Lang = l;
						this.colCatPath.Add(c.Branch, l.ToString());
						this.colCatSpec.Add(c.Specification, "@" + l.ToString());
					}
					this.strVNC = c.Navigation;
					// "#" is treated as no navigation; btnOK_Click writes strVisNavCat only when
					// strVNC is non-empty, so the header keeps its value.
					if (strVNC == "#")
					{
						this.strVNC = "";
					}
				}
				else
				{
					this.colCatPath.Add(n.FullPath, this.er.cats.LoadedLang.ToString());
					this.colCatSpec.Add(n.Specification, "@" + this.er.cats.LoadedLang.ToString());
					this.strVNC = n.VNC;
				}

				try
				{
					// The Collection indexer throws for a missing key, so the node's own
					// specification is used as a fallback.
					this.txtSpecification.Text = System.Convert.ToString(this.colCatSpec["@" + this.er.cats.LoadedLang.ToString()]);
				}
				catch (Exception)
				{
					this.txtSpecification.Text = n.Specification;
				}

				this.cmbNorm.SelectedIndex = (int)n.Norm;
				this.guidCat = n.catGUID;
				this.ttp.SetToolTip(this.txtSpecification, n.catGUID);

				this.nCatalogID = n.Catalog;
				this.ttp.SetToolTip(this.cmbNorm, System.Convert.ToString(n.Catalog));

				this.bCodeChange = false;

				this.bNew = n.IsNewCreated;
				// A non-null Tag marks an editable category. It enables specification, norm and
				// all three commands, sets nPartVer to -1 and switches to EDIT_SMAP_EDITEMPTY.
				e = (n.Tag != null);
				this.txtSpecification.ReadOnly = (! (e));
				this.cmbNorm.Enabled = e;

				if (e == true)
				{
					this.nPartVer = -1;
				}
				else
				{
					this.nPartVer = n.nPartVersion;
				}

				this.cmdRenameCat.Enabled = e;
				this.cmdDeleteCat.Enabled = e;
				this.cmdNewCat.Enabled = e;

				if (e)
				{
					this.em = EDIT_MODE.EDIT_SMAP_EDITEMPTY;
				}
				else
				{
					this.em = EDIT_MODE.EDIT_SMAP_NOCHAR;
				}

				this.id_cat = n.ID;
			}
			catch (Exception ex)
			{
                (PartEditorApp.lm).Log(ex);
			}
		}

		/// <summary>
		/// All commands are disabled while the label editor is open; tvwCat_AfterLabelEdit restores
		/// them from bDelete and bAdd.
		/// </summary>
		private void tvwCat_BeforeLabelEdit(object sender, System.Windows.Forms.NodeLabelEditEventArgs e)
		{
			this.bDelete = this.cmdDeleteCat.Enabled;
			this.bAdd = this.cmdNewCat.Enabled;
			this.cmdRenameCat.Enabled = false;
			this.cmdDeleteCat.Enabled = false;
			this.cmdNewCat.Enabled = false;
		}

		private void tvwCat_AfterLabelEdit(object sender, System.Windows.Forms.NodeLabelEditEventArgs e)
		{
			try
			{
				this.lastEdited = (CatNode) e.Node;
				// A null label means the text was not changed, and the handler leaves before the
				// restore step at the end.
				if (e.Label == null)
				{
					return ;
				}
				System.Windows.Forms.TreeNodeCollection colNodes;
				if (e.Node.Parent == null)
				{
					colNodes = ((System.Windows.Forms.TreeView) sender).Nodes;
				}
				else
				{
					colNodes = e.Node.Parent.Nodes;
				}

				// A name is rejected if it is blank after trimming, contains CATEGORY_SEPARATOR,
				// or matches a sibling's text ignoring case. The node itself is excluded from the
				// sibling check.
				bool bOK = true;
				if (Strings.Len(Strings.Trim(e.Label)) < 1)
				{
					bOK = false;
				}
				else if ((e.Label.IndexOf(General.CATEGORY_SEPARATOR) >= 0))
				{
					bOK = false;
				}
				else
				{
					foreach (System.Windows.Forms.TreeNode n in colNodes)
					{
						if (n.Text.ToUpper() == e.Label.ToUpper() & (n) != e.Node)
						{
							bOK = false;
							break;
						}
					}
				}

				if (! bOK)
				{
					Base.Controls.MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor","peInvalidCategoryName","#<peInvalidCategoryName>"] + "\r\n\r\n" + "'" + e.Label + "'", System.Windows.Forms.MessageBoxIcon.Exclamation, LogMan.strApp);
					e.CancelEdit = true;
					return ;
				}
			}
			catch (Exception)
			{
			}

			// Rename is always re-enabled; Delete and New get their states from before the edit.
			this.tvwCat.LabelEdit = false;
			this.cmdRenameCat.Enabled = true;
			this.cmdDeleteCat.Enabled = this.bDelete;
			this.cmdNewCat.Enabled = this.bAdd;
		}

		/// <summary>
		/// Only user typing in an editable box reaches the node. colCatSpec is replaced by a single
		/// entry for the loaded language. In btnOK_Click, other languages then fall back to that
		/// text wherever their specification is empty or bNew is set.
		/// </summary>
		private void txtSpecification_TextChanged(object sender, System.EventArgs e)
		{
			if (this.bCodeChange == true)
			{
				return ;
			}
			try
			{
				if ((((TextBox) sender).ReadOnly) == false)
				{
					this.tvwCat.LastSelectedNode.Specification = this.txtSpecification.Text;
					this.colCatSpec = new Microsoft.VisualBasic.Collection();
					this.colCatSpec.Add(this.txtSpecification.Text, "@" + this.er.cats.LoadedLang.ToString());
				}
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Writes the chosen norm to the selected node only for user changes on an enabled combo;
		/// index -1 is ignored.
		/// </summary>
		private void cmbNorm_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (this.bCodeChange == true)
			{
				return ;
			}
			if ((this.cmbNorm.SelectedIndex < 0))
			{
				return ;
			}
			try
			{
				if ((((Control) sender).Enabled))
				{
					this.tvwCat.SelectedNode.Norm = (NORM_ID) this.cmbNorm.SelectedIndex;
				}
			}
			catch
			{
			}
		}

		private void tvwCat_NoNodeSelected()
		{
			this.tvwCat_ParentCategorySelected(null);
		}

		/// <summary>
		/// Restores default colours on the previously selected node when the click lands elsewhere,
		/// then selects the node under the pointer. A click on empty space selects null and clears
		/// bNodeSelected.
		/// </summary>
		private void tvwCat_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			CatNode nSelUnder = (CatNode) this.tvwCat.GetNodeAt(e.X, e.Y);
			try
			{
				if ((nSelUnder as CatNode) != this.tvwCat.SelectedNode)
				{
					this.tvwCat.SelectedNode.BackColor = System.Drawing.Color.White;
					this.tvwCat.SelectedNode.ForeColor = System.Drawing.Color.Black;
				}
			}
			catch
			{
			}
			this.tvwCat.SelectedNode = nSelUnder as CatNode;
			this.bNodeSelected = (nSelUnder != null);
		}

		private void tvwCat_SelectedNodeChanged(object sender, EventArgs e)
		{
			if (! this.bNodeSelected)
			{
				this.tvwCat.SelectedNode = null;
			}
		}

		/// <summary>
		/// If a label edit is open, it is ended first. With no selection, the just-edited node
		/// becomes the parent. A null selection adds at root level.
		/// </summary>
		private void ctmAdd_Click(object sender, System.EventArgs e)
		{

			if (this.tvwCat.LabelEdit)
			{
				this.tvwCat.LabelEdit = false;
				if (this.tvwCat.SelectedNode == null)
				{
					this.tvwCat.SelectedNode = this.lastEdited;
				}
			}
			this.AddCategory(this.tvwCat.SelectedNode);
		}

		private void ctmEdit_Click(object sender, System.EventArgs e)
		{
			this.EditCategory(this.tvwCat.SelectedNode);
		}

		private void ctmDelete_Click(object sender, System.EventArgs e)
		{
			DeleteCategory(this.tvwCat.SelectedNode);
		}

		/// <summary>
		/// Re-runs the selection handler so the collections and fields match the selected node. It
		/// creates a stream if none exists. It reloads characteristics when the category path or
		/// part version changed. Then it writes path and specification per language, and finally
		/// norm, catalog, GUID, navigation and version into the header.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if (this.tvwCat.SelectedNode != null)
			{
				this.tvwCat_EndCategorySelected(this.tvwCat.SelectedNode);
			}

			if (this.er.ss == null)
			{
                this.er.CreateSmap();
				this.er.ss.SetLangID(this.er.cats.LoadedLang);
			}

			bool bLangChanged = false;
			string s = null;
			try
			{
				// Takes the path for the stream's language and falls back to the default
				// language's key when that entry is missing.
				s = System.Convert.ToString(this.colCatPath[this.er.ss.nLangID.ToString()]);
			}
			catch (Exception)
			{
				s = System.Convert.ToString(this.colCatPath[(Settings.DefaultLanguage).ToString()]);
			}


			// Paths are compared ignoring case, so "A\B" against "a\b" alone does not trigger a
			// reload; a differing part version still does.
			if (this.er.ss.LH().strCatPath.ToUpper() != s.ToUpper() | this.er.ss.SH.PartVersion.ToInteger() != this.nPartVer)
			{
				// A category from er.cats in EDIT_SMAP_NOCHAR mode loads its characteristics by
				// ID, and bNew is set so the language loops below overwrite existing paths.
				if (this.em == EDIT_MODE.EDIT_SMAP_NOCHAR & this.id_cat >= 0)
				{
					this.er.LoadCharsFromDB(this.id_cat);
					this.bNew = true;
				}
				else
				{
					// neue Kategorie erstellt. Vorlage enthält zu ändernde Zeichentypen
					if (this.er.InfoPM.nPropSum < 1 & this.er.PartType.Length > 0)
					{
						string [] Chars = StdCodeHelper.GetChars(this.er.PartType);
						foreach (string ct in Chars)
						{
							var c = DefCharSet.GetProp(ct);
							this.er.AddChar(c);
						}
						this.er.LoadChars();
					}

					// If there are still no properties, one new item for the stream's part and
					// language is created and loaded.
					if (this.er.InfoPM.nPropSum < 1)
					{
						this.er.colCharItems = new Microsoft.VisualBasic.Collection();
						AlleVia.Common.Streams.PropItem pi = this.er.InfoPM.NewItem(this.er.ss.iPart, this.er.ss.nLangID);
						this.er.colCharItems.Add(pi, pi.iProp.ToString());
						this.er.LoadCharItem(pi);
					}
				}
				bLangChanged = true;
			}

			// For a new category, languages in the stream that are not supported get the loaded
			// language's path and specification, or empty strings if those keys are missing.
			if (this.bNew == true)
			{
				foreach (Language l in this.er.ss.si.Langs)
				{
					if (! Settings.SupportedLanguages.Contains(l))
					{
						try
						{
							this.er.ss.LH(l).strCatPath = System.Convert.ToString(this.colCatPath[this.er.cats.LoadedLang.ToString()]);
						}
						catch (Exception)
						{
							this.er.ss.LH(l).strCatPath = "";
						}

						try
						{
							this.er.ss.LH(l).strCatSpec = System.Convert.ToString(this.colCatSpec["@" + this.er.cats.LoadedLang.ToString()]);
						}
						catch (Exception)
						{
							this.er.ss.LH(l).strCatSpec = "";
						}

					}
				}
			}

			var lc = new System.Collections.ArrayList();
			foreach (Language l in Settings.SupportedLanguages)
			{
				lc.Add(l);
			}

			// In SPFMode the stream's own languages are added to the supported ones, without
			// duplicates.
			if (Settings.SPFMode)
			{
				foreach (Language l in this.er.ss.si.Langs)
				{
					if (! lc.Contains(l))
					{
						lc.Add(l);
					}
				}
			}

			foreach (Language l in lc)
			{
				try
				{
					this.er.ss.LH(l).strCatPath = System.Convert.ToString(this.colCatPath[l.ToString()]);
				}
				catch (Exception)
				{
					try
					{
						// A language without its own entry gets the loaded language's path, but
						// only if its stored path is empty or the category is new.
						if (Strings.Len(this.er.ss.LH(l).strCatPath) < 1 | this.bNew == true)
						{
							this.er.ss.LH(l).strCatPath = System.Convert.ToString(this.colCatPath[this.er.cats.LoadedLang.ToString()]);
						}
					}
					catch (Exception)
					{
					}
				}

				try
				{
					this.er.ss.LH(l).strCatSpec = System.Convert.ToString(this.colCatSpec["@" + l.ToString()]);
				}
				catch (Exception)
				{
					try
					{
						if (Strings.Len(this.er.ss.LH(l).strCatSpec) < 1 | this.bNew == true)
						{
							this.er.ss.LH(l).strCatSpec = System.Convert.ToString(this.colCatSpec["@" + this.er.cats.LoadedLang.ToString()]);
						}
					}
					catch (Exception)
					{
					}
				}

				// An empty part file name for the language is filled from the file name of
				// er.strFilePath.
				if (Strings.Len(this.er.ss.LD(l).strPartFileName) < 1)
				{
					this.er.ss.LD(l).strPartFileName = FileServer.GetFileName(this.er.strFilePath);
				}
			}

			this.er.ss.SH.nNormID = (NORM_ID) this.cmbNorm.SelectedIndex;
			this.er.ss.SH.nCatalogID = this.nCatalogID;
			this.er.ss.SH.guidCat = this.guidCat;
			if (Strings.Len(this.strVNC) > 0)
			{
				this.er.ss.SH.strVisNavCat = this.strVNC;
			}
			// -1 keeps the header's version, or sets 1.0 if the header has none.
			if (this.nPartVer >= 0)
			{
				this.er.ss.SH.PartVersion = new AlleVia.Common.SmapVersion(this.nPartVer);
			}
			else if (this.er.ss.SH.PartVersion == null)
			{
				this.er.ss.SH.PartVersion = new AlleVia.Common.SmapVersion(1, 0);
			}
			this.er.SetMode(this.em, this.er.pt);
			this.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Hide();
			// The header-changed notification comes after the dialog is hidden, once all header
			// fields are written.
			this.er.OnHeaderChanged();

		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Hide();
		}

		#endregion
		#region I_EditControl Implementation

		public void SetMode(EDIT_MODE em, PART_TYPE pt)
		{
			this.em = em;
		}

		/// <summary>
		/// Refreshes the fields for the current selection. A leaf or any node with a positive ID is
		/// treated as an end category. A node with ID 0 and children is treated as a parent.
		/// </summary>
		public void UpdateView()
		{
			var n = this.tvwCat.SelectedNode;
			if (n == null)
			{
				this.tvwCat_NoNodeSelected();
				return ;
			}

			if (n.Nodes.Count == 0 | n.ID > 0)
			{
				this.tvwCat_EndCategorySelected(n);
				return ;
			}

			this.tvwCat_ParentCategorySelected(n);
		}


		/// <summary>
		/// Always succeeds; there is nothing to check here.
		/// </summary>
		public bool Validate(PART_TYPE pt, LogMan lm)
		{
			return true;
		}

		/// <summary>
		/// Binds the report to er.cats only once; later calls keep the first data source.
		/// </summary>
		public void LoadData()
		{
			if (repCat.DataSource == null)
			{
				repCat.DataSource = er.cats;
			}
		}

		public bool ReloadOnSwitch
		{
			get
			{
				return false;
			}
		}

		public void ShowInfo()
		{
		}

		public bool CanShowInfo()
		{
			return false;
		}

		public void SaveData()
		{
		}

		/// <summary>
		/// The Lrs argument is not used; the texts are reapplied through langRes1's EndInit.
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
