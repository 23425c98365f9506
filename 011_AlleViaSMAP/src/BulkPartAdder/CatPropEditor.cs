/*
 * Lets the user pick a category in a tree, edit its properties in a grid and set header fields
 * (specification, standard, version) of a SingleLangEditReport. Assigning Report subscribes to the
 * report's header and category-version events and calls RebindReport, which binds the grid and
 * tree, sets the two check boxes from the source files, publishes them to BulkPartApp and reloads
 * the header through OnHeaderChanged. UpdateReport writes the controls back into er.rowHeader, and
 * the add and remove handlers call it before changing report data. While OnHeaderChanged applies a
 * header, bLoading keeps the tree's selection events from reloading a category.
 */
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using AlleVia.SMAP.Base.Controls;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.Common.Streams;
using AlleVia.Common;
using AlleVia.SMAP.EditControls;
namespace AlleVia.SMAP.BulkPartAdder
{
	/// <summary>
	/// Handlers such as OnStdCategorySelected, UpdateReport and cmdAddChar_Click use er directly,
	/// so Report must be assigned before the tree or the commands are used.
	/// </summary>
	public class CatPropEditor : ControlC, I_SingleLangConsumer
	{
		/// <summary>
		/// Category data source built in the constructor and handed to ctrCatEdit by RebindReport.
		/// </summary>
		protected CatDictReport catrep;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnNewCat;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnRenameCat;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnDeleteCat;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnAddChar;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnAddCustom;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnRemove;
		internal AlleVia.Common.UserInterfaces.Controls.ContextMenuContainerC ContextMenuContainerC1;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC cmCats;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC mitNewCat;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC mitRenameCat;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC mitDeleteCat;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC cmProps;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC mitAddChar;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC mitAddCustom;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC mitRemove;
		private System.ComponentModel.IContainer components;
		internal AlleVia.Common.UserInterfaces.Controls.ToolBarC tlbCatProp;
		internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdNewCat;
		private AlleVia.Common.UserInterfaces.Controls.CommandC cmdNewFromInvContentCenterCat;
		internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC pnlCatProp;
		internal AlleVia.Common.UserInterfaces.Controls.GroupBoxC grbCat;
		internal AlleVia.Common.UserInterfaces.Controls.GroupBoxC grbProperties;
		internal AlleVia.Common.UserInterfaces.Controls.ComboC cmbNorm;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblNorm;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblSpecification;
		internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtSpecification;
		internal AlleVia.SMAP.BulkPartAdder.EditPropGrid fxgProps;
		internal AlleVia.SMAP.EditControls.CatTreeEditor ctrCatEdit;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblVersion;
		internal AlleVia.Common.UserInterfaces.Controls.ComboC txtVersion;
		private AlleVia.Common.UserInterfaces.Controls.CommandC cmdRemoveCat;
		private AlleVia.Common.UserInterfaces.Controls.CommandC cmdRenameCat;
		private AlleVia.Common.UserInterfaces.Controls.CommandC cmdAddChar;
		internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdAddCustom;
		private AlleVia.Common.UserInterfaces.Controls.CommandC cmdRemove;
		internal AlleVia.Common.UserInterfaces.Controls.SplitterC splCatProp;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkNewFiles;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkMultiparts;
		/// <summary>
		/// Current report; assign it through Report so its event subscriptions stay paired.
		/// </summary>
		protected SingleLangEditReport er = null;
		/// <summary>
		/// Hash code of the SourceFiles collection last evaluated; RebindReport recomputes the
		/// check box states only when it differs, so repeated rebinds keep the user's choices.
		/// </summary>
		private int _lastSFhash = 0;
		/// <summary>
		/// Cleared when a released, read-only source file is found; afterwards unchecking
		/// chkMultiparts leaves chkNewFiles locked, and nothing here sets it back to true.
		/// </summary>
		private bool editAllowed = true;
		/// <summary>
		/// True while OnHeaderChanged selects the stored branch, so the selection events that
		/// SelectNode raises do not reload a category.
		/// </summary>
		private bool bLoading = false;
		/// <summary>
		/// Last category chosen in the tree; gives the branch for UpdateReport and for the version
		/// lookup in txtVersion_Leave.
		/// </summary>
		private CatNode lastCatNode = null;
		/// <summary>
		/// Alias-to-version table for the current category, filled by OnHeaderChanged; its keys are
		/// the txtVersion list items.
		/// </summary>
		private Hashtable htCatVerAliases;
		public CatPropEditor()
		{
			this.components = new System.ComponentModel.Container();
			InitializeComponent();
			// Handlers are attached after InitializeComponent because the controls exist only from
			// then on.
			chkMultiparts.CheckedChanged += new EventHandler(chkMultiparts_CheckedChanged);
			txtVersion.Leave += new EventHandler(txtVersion_Leave);
			txtVersion.KeyPress += new KeyPressEventHandler(txtVersion_KeyPress);
			this.ctrCatEdit.AllowAddChanged += new AlleVia.SMAP.EditControls.CatTreeEditor.AllowAddChangedEventHandler(this.ctrCatEdit_AllowAddChanged);
			this.ctrCatEdit.AllowDeleteChanged += new AlleVia.SMAP.EditControls.CatTreeEditor.AllowDeleteChangedEventHandler(this.ctrCatEdit_AllowDeleteChanged);
			this.ctrCatEdit.AllowEditChanged += new AlleVia.SMAP.EditControls.CatTreeEditor.AllowEditChangedEventHandler(this.ctrCatEdit_AllowEditChanged);
			this.ctrCatEdit.ParentCategorySelected += new AlleVia.SMAP.Controls.CatViewer.ParentCategorySelectedEventHandler(this.OnParentCategorySelected);
			this.ctrCatEdit.StdCategorySelected += new AlleVia.SMAP.EditControls.CatTreeEditor.StdCategorySelectedEventHandler(this.OnStdCategorySelected);
			this.ctrCatEdit.UserCategorySelected += new AlleVia.SMAP.EditControls.CatTreeEditor.UserCategorySelectedEventHandler(this.OnUserCategorySelected);
			this.fxgProps.PropSelected += new AlleVia.SMAP.BulkPartAdder.EditPropGrid.PropSelectedEventHandler(this.fxgProps_PropSelected);
			this.grbProperties.MouseDown += new System.Windows.Forms.MouseEventHandler(this.grbProperties_MouseDown);
			this.cmdNewFromInvContentCenterCat.Executed += new System.EventHandler(this.cmdNewFromInvContentCenterCat_Click);
			this.cmdNewCat.Executed += new EventHandler(this.cmdNewCat_Click);
			this.cmdRemoveCat.Executed += new EventHandler(this.cmdRemoveCat_Click);
			this.cmdRenameCat.Executed += new EventHandler(this.cmdRenameCat_Click);
			this.cmdAddChar.Executed += new EventHandler(this.cmdAddChar_Click);
			this.cmdAddCustom.Executed += new EventHandler(this.cmdAddCustom_Click);
			this.cmdRemove.Executed += new EventHandler(this.cmdRemove_Click);
			this.chkNewFiles.CheckedChanged += new System.EventHandler(this.chkEditMode_CheckedChanged);
			// Runtime-only setup: the standard list, the category data report, context menus and
			// localized tooltips.
			if (!this.DesignMode)
			{
				ToolTip tt1;
				ToolTip tt2;
				// Adds 20 entries so that list index i is (NORM_ID)i; SelectedNorm depends on
				// this, e.g. index 3 maps to (NORM_ID)3.
				for (int i = 0; i <= 19; i++)
				{
					this.cmbNorm.Items.Add((object)Base.General.NormToString((NORM_ID)i));
				}
				this.cmbNorm.SelectedIndex = 0;
				this.catrep = new CatDictReport(this.components);
				// Right-clicking the tree shows the category menu, and right-clicking the grid
				// shows the property menu.
				this.ContextMenuContainerC1.SetContextMenuEx(this.ctrCatEdit, this.cmCats);
				this.ContextMenuContainerC1.SetContextMenuEx(this.fxgProps, this.cmProps);
				this.btnAddChar.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "btnAddCharTooltip", ""];
				this.btnAddCustom.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "btnAddCustomTooltip", ""];
				this.btnDeleteCat.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "btnDeleteCatTooltip", ""];
				this.btnRemove.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "btnRemoveTooltip", ""];
				this.btnNewCat.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "btnNewCatTooltip", ""];
				this.btnRenameCat.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "btnRenameCatTooltip", ""];
				tt1 = new ToolTip();
				tt2 = new ToolTip();
				tt1.SetToolTip(this.chkMultiparts, Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "chkMultipartsTooltip", ""]);
				tt2.SetToolTip(this.chkNewFiles, Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "chkNewFilesTooltip", ""]);
			}
		}
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (this.components != null)
				{
					this.components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		#region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CatPropEditor));
            this.tlbCatProp = new AlleVia.Common.UserInterfaces.Controls.ToolBarC();
            this.btnNewCat = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.cmdNewCat = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.btnRenameCat = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.cmdRenameCat = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.btnDeleteCat = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.cmdRemoveCat = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.btnAddChar = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.cmdAddChar = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.btnAddCustom = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.cmdAddCustom = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.btnRemove = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.cmdRemove = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdNewFromInvContentCenterCat = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.pnlCatProp = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
            this.grbProperties = new AlleVia.Common.UserInterfaces.Controls.GroupBoxC();
            this.fxgProps = new AlleVia.SMAP.BulkPartAdder.EditPropGrid();
            this.splCatProp = new AlleVia.Common.UserInterfaces.Controls.SplitterC();
            this.grbCat = new AlleVia.Common.UserInterfaces.Controls.GroupBoxC();
            this.txtVersion = new AlleVia.Common.UserInterfaces.Controls.ComboC();
            this.lblVersion = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.ctrCatEdit = new AlleVia.SMAP.EditControls.CatTreeEditor();
            this.cmbNorm = new AlleVia.Common.UserInterfaces.Controls.ComboC();
            this.lblNorm = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblSpecification = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.txtSpecification = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.chkNewFiles = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
            this.chkMultiparts = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
            this.ContextMenuContainerC1 = new AlleVia.Common.UserInterfaces.Controls.ContextMenuContainerC();
            this.cmCats = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.mitNewCat = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.mitRenameCat = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.mitDeleteCat = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.cmProps = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.mitAddChar = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.mitAddCustom = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.mitRemove = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.tlbCatProp)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdNewCat)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdRenameCat)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdRemoveCat)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdAddChar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdAddCustom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdRemove)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdNewFromInvContentCenterCat)).BeginInit();
            this.pnlCatProp.SuspendLayout();
            this.grbProperties.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.fxgProps)).BeginInit();
            this.grbCat.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ContextMenuContainerC1)).BeginInit();
            this.SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.CallInEndInit = true;
            this.langRes1.ControlClass = "CatPropEditor";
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
            this.btnDeleteCat,
            this.btnAddChar,
            this.btnAddCustom,
            this.btnRemove});
            this.tlbCatProp.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.tlbCatProp, AlleVia.Common.LRSOption.loNone);
            this.tlbCatProp.Name = "tlbCatProp";
            this.tlbCatProp.Size = new System.Drawing.Size(600, 33);
            this.tlbCatProp.Stretch = true;
            this.tlbCatProp.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.tlbCatProp.TabIndex = 23;
            this.tlbCatProp.TabStop = false;
            // 
            // btnNewCat
            // 
            this.btnNewCat.Command = this.cmdNewCat;
            this.btnNewCat.Icon = ((System.Drawing.Icon)(resources.GetObject("btnNewCat.Icon")));
            this.btnNewCat.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.MediumImages;
            this.btnNewCat.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnNewCat, AlleVia.Common.LRSOption.loChildren);
            this.btnNewCat.Name = "btnNewCat";
            this.btnNewCat.SubItemsExpandWidth = 14;
            this.btnNewCat.Tooltip = "#";
            // 
            // cmdNewCat
            // 
            this.langRes1.SetLRSable(this.cmdNewCat, AlleVia.Common.LRSOption.loChildren);
            this.cmdNewCat.Name = "cmdNewCat";
            this.cmdNewCat.Shortcut = DevComponents.DotNetBar.eShortcut.ShiftIns;
            this.cmdNewCat.Text = "";
            this.cmdNewCat.Visible = true;
            // 
            // btnRenameCat
            // 
            this.btnRenameCat.Command = this.cmdRenameCat;
            this.btnRenameCat.Enabled = false;
            this.btnRenameCat.Icon = ((System.Drawing.Icon)(resources.GetObject("btnRenameCat.Icon")));
            this.btnRenameCat.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.MediumImages;
            this.btnRenameCat.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnRenameCat, AlleVia.Common.LRSOption.loChildren);
            this.btnRenameCat.Name = "btnRenameCat";
            this.btnRenameCat.SubItemsExpandWidth = 14;
            this.btnRenameCat.Tooltip = "#";
            // 
            // cmdRenameCat
            // 
            this.cmdRenameCat.Enabled = false;
            this.langRes1.SetLRSable(this.cmdRenameCat, AlleVia.Common.LRSOption.loChildren);
            this.cmdRenameCat.Name = "cmdRenameCat";
            this.cmdRenameCat.Shortcut = DevComponents.DotNetBar.eShortcut.F2;
            this.cmdRenameCat.Text = "";
            this.cmdRenameCat.Visible = true;
            // 
            // btnDeleteCat
            // 
            this.btnDeleteCat.Command = this.cmdRemoveCat;
            this.btnDeleteCat.Enabled = false;
            this.btnDeleteCat.Icon = ((System.Drawing.Icon)(resources.GetObject("btnDeleteCat.Icon")));
            this.btnDeleteCat.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.MediumImages;
            this.btnDeleteCat.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnDeleteCat, AlleVia.Common.LRSOption.loChildren);
            this.btnDeleteCat.Name = "btnDeleteCat";
            this.btnDeleteCat.SubItemsExpandWidth = 14;
            this.btnDeleteCat.Tooltip = "#";
            // 
            // cmdRemoveCat
            // 
            this.cmdRemoveCat.Enabled = false;
            this.langRes1.SetLRSable(this.cmdRemoveCat, AlleVia.Common.LRSOption.loChildren);
            this.cmdRemoveCat.Name = "cmdRemoveCat";
            this.cmdRemoveCat.Shortcut = DevComponents.DotNetBar.eShortcut.ShiftDel;
            this.cmdRemoveCat.Text = "";
            this.cmdRemoveCat.Visible = true;
            // 
            // btnAddChar
            // 
            this.btnAddChar.BeginGroup = true;
            this.btnAddChar.Command = this.cmdAddChar;
            this.btnAddChar.Icon = ((System.Drawing.Icon)(resources.GetObject("btnAddChar.Icon")));
            this.btnAddChar.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.MediumImages;
            this.btnAddChar.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnAddChar, AlleVia.Common.LRSOption.loChildren);
            this.btnAddChar.Name = "btnAddChar";
            this.btnAddChar.SubItemsExpandWidth = 14;
            this.btnAddChar.Tooltip = "#";
            // 
            // cmdAddChar
            // 
            this.langRes1.SetLRSable(this.cmdAddChar, AlleVia.Common.LRSOption.loChildren);
            this.cmdAddChar.Name = "cmdAddChar";
            this.cmdAddChar.Shortcut = DevComponents.DotNetBar.eShortcut.CtrlI;
            this.cmdAddChar.Text = "";
            this.cmdAddChar.Visible = true;
            // 
            // btnAddCustom
            // 
            this.btnAddCustom.Command = this.cmdAddCustom;
            this.btnAddCustom.Icon = ((System.Drawing.Icon)(resources.GetObject("btnAddCustom.Icon")));
            this.btnAddCustom.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.MediumImages;
            this.btnAddCustom.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnAddCustom, AlleVia.Common.LRSOption.loChildren);
            this.btnAddCustom.Name = "btnAddCustom";
            this.btnAddCustom.SubItemsExpandWidth = 14;
            this.btnAddCustom.Tooltip = "#";
            // 
            // cmdAddCustom
            // 
            this.langRes1.SetLRSable(this.cmdAddCustom, AlleVia.Common.LRSOption.loChildren);
            this.cmdAddCustom.Name = "cmdAddCustom";
            this.cmdAddCustom.Shortcut = DevComponents.DotNetBar.eShortcut.CtrlShiftC;
            this.cmdAddCustom.Text = "";
            this.cmdAddCustom.Visible = true;
            // 
            // btnRemove
            // 
            this.btnRemove.Command = this.cmdRemove;
            this.btnRemove.Enabled = false;
            this.btnRemove.Icon = ((System.Drawing.Icon)(resources.GetObject("btnRemove.Icon")));
            this.btnRemove.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.MediumImages;
            this.btnRemove.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnRemove, AlleVia.Common.LRSOption.loChildren);
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.SubItemsExpandWidth = 14;
            this.btnRemove.Tooltip = "#";
            // 
            // cmdRemove
            // 
            this.cmdRemove.Enabled = false;
            this.langRes1.SetLRSable(this.cmdRemove, AlleVia.Common.LRSOption.loChildren);
            this.cmdRemove.Name = "cmdRemove";
            this.cmdRemove.Shortcut = DevComponents.DotNetBar.eShortcut.CtrlDel;
            this.cmdRemove.Text = "";
            this.cmdRemove.Visible = true;
            // 
            // cmdNewFromInvContentCenterCat
            // 
            this.langRes1.SetLRSable(this.cmdNewFromInvContentCenterCat, AlleVia.Common.LRSOption.loChildren);
            this.cmdNewFromInvContentCenterCat.Name = "cmdNewFromInvContentCenterCat";
            this.cmdNewFromInvContentCenterCat.Visible = true;
            // 
            // pnlCatProp
            // 
            this.pnlCatProp.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlCatProp.Controls.Add(this.grbProperties);
            this.pnlCatProp.Controls.Add(this.splCatProp);
            this.pnlCatProp.Controls.Add(this.grbCat);
            this.pnlCatProp.DisabledBackColor = System.Drawing.Color.Empty;
            this.pnlCatProp.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.pnlCatProp.Location = new System.Drawing.Point(4, 36);
            this.langRes1.SetLRSable(this.pnlCatProp, AlleVia.Common.LRSOption.loChildren);
            this.pnlCatProp.Name = "pnlCatProp";
            this.pnlCatProp.Size = new System.Drawing.Size(592, 424);
            this.pnlCatProp.TabIndex = 1;
            // 
            // grbProperties
            // 
            this.grbProperties.BackColor = System.Drawing.Color.Transparent;
            this.grbProperties.Controls.Add(this.fxgProps);
            this.grbProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grbProperties.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.grbProperties.ForeColor = System.Drawing.Color.Black;
            this.grbProperties.Location = new System.Drawing.Point(223, 0);
            this.langRes1.SetLRSable(this.grbProperties, AlleVia.Common.LRSOption.loChildren);
            this.grbProperties.Name = "grbProperties";
            this.grbProperties.Size = new System.Drawing.Size(369, 424);
            this.grbProperties.TabIndex = 2;
            this.grbProperties.TabStop = false;
            this.grbProperties.Text = "Properties";
            // 
            // fxgProps
            // 
            this.fxgProps.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
            this.fxgProps.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.fxgProps.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D;
            this.fxgProps.ColumnInfo = "5,0,0,0,0,90,Columns:0{Width:50;}\t1{Width:51;}\t2{Width:48;}\t3{Width:48;}\t";
            this.fxgProps.ExtendLastCol = true;
            this.fxgProps.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.fxgProps.Location = new System.Drawing.Point(8, 24);
            this.langRes1.SetLRSable(this.fxgProps, AlleVia.Common.LRSOption.loNone);
            this.fxgProps.Name = "fxgProps";
            this.fxgProps.Rows.Count = 1;
            this.fxgProps.Rows.DefaultSize = 18;
            this.fxgProps.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell;
            this.fxgProps.Size = new System.Drawing.Size(352, 392);
            this.fxgProps.StyleInfo = resources.GetString("fxgProps.StyleInfo");
            this.fxgProps.TabIndex = 0;
            // 
            // splCatProp
            // 
            this.splCatProp.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.splCatProp.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.splCatProp.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.splCatProp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.splCatProp.ExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.splCatProp.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.splCatProp.ExpandLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.splCatProp.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.splCatProp.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.splCatProp.GripDarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.splCatProp.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.splCatProp.GripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.splCatProp.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.splCatProp.HotBackColor = System.Drawing.Color.FromArgb(((int)(((byte)(252)))), ((int)(((byte)(151)))), ((int)(((byte)(61)))));
            this.splCatProp.HotBackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(184)))), ((int)(((byte)(94)))));
            this.splCatProp.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2;
            this.splCatProp.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground;
            this.splCatProp.HotExpandFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.splCatProp.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.splCatProp.HotExpandLineColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.splCatProp.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.splCatProp.HotGripDarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(101)))), ((int)(((byte)(147)))), ((int)(((byte)(207)))));
            this.splCatProp.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.splCatProp.HotGripLightColor = System.Drawing.Color.FromArgb(((int)(((byte)(227)))), ((int)(((byte)(239)))), ((int)(((byte)(255)))));
            this.splCatProp.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
            this.splCatProp.Location = new System.Drawing.Point(220, 0);
            this.langRes1.SetLRSable(this.splCatProp, AlleVia.Common.LRSOption.loChildren);
            this.splCatProp.MinExtra = 200;
            this.splCatProp.MinSize = 150;
            this.splCatProp.Name = "splCatProp";
            this.splCatProp.Size = new System.Drawing.Size(3, 424);
            this.splCatProp.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007;
            this.splCatProp.TabIndex = 1;
            this.splCatProp.TabStop = false;
            // 
            // grbCat
            // 
            this.grbCat.BackColor = System.Drawing.Color.Transparent;
            this.grbCat.Controls.Add(this.txtVersion);
            this.grbCat.Controls.Add(this.lblVersion);
            this.grbCat.Controls.Add(this.ctrCatEdit);
            this.grbCat.Dock = System.Windows.Forms.DockStyle.Left;
            this.grbCat.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.grbCat.ForeColor = System.Drawing.Color.Black;
            this.grbCat.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.grbCat, AlleVia.Common.LRSOption.loChildren);
            this.grbCat.Name = "grbCat";
            this.grbCat.Size = new System.Drawing.Size(220, 424);
            this.grbCat.TabIndex = 0;
            this.grbCat.TabStop = false;
            this.grbCat.Text = "Category";
            // 
            // txtVersion
            // 
            this.txtVersion.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtVersion.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.txtVersion.Location = new System.Drawing.Point(116, 396);
            this.langRes1.SetLRSable(this.txtVersion, AlleVia.Common.LRSOption.loText);
            this.txtVersion.Name = "txtVersion";
            this.txtVersion.Size = new System.Drawing.Size(96, 21);
            this.txtVersion.TabIndex = 2;
            // 
            // lblVersion
            // 
            this.lblVersion.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblVersion.AutoSize = false;
            this.lblVersion.BackColor = System.Drawing.Color.Transparent;
            this.lblVersion.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblVersion.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblVersion.Location = new System.Drawing.Point(6, 396);
            this.langRes1.SetLRSable(this.lblVersion, AlleVia.Common.LRSOption.loChildren);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(104, 21);
            this.lblVersion.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblVersion.TabIndex = 1;
            this.lblVersion.Text = "Version:";
            // 
            // ctrCatEdit
            // 
            this.ctrCatEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ctrCatEdit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.ctrCatEdit.Location = new System.Drawing.Point(8, 24);
            this.langRes1.SetLRSable(this.ctrCatEdit, AlleVia.Common.LRSOption.loChildren);
            this.ctrCatEdit.Name = "ctrCatEdit";
            this.ctrCatEdit.SaveFileName = null;
            this.ctrCatEdit.Size = new System.Drawing.Size(204, 366);
            this.ctrCatEdit.TabIndex = 0;
            // 
            // cmbNorm
            // 
            this.cmbNorm.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.cmbNorm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbNorm.FlatStyle = System.Windows.Forms.FlatStyle.Standard;
            this.cmbNorm.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.cmbNorm.Location = new System.Drawing.Point(120, 496);
            this.langRes1.SetLRSable(this.cmbNorm, AlleVia.Common.LRSOption.loText);
            this.cmbNorm.Name = "cmbNorm";
            this.cmbNorm.Size = new System.Drawing.Size(96, 21);
            this.cmbNorm.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.cmbNorm.TabIndex = 15;
            // 
            // lblNorm
            // 
            this.lblNorm.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblNorm.AutoSize = false;
            this.lblNorm.BackColor = System.Drawing.Color.Transparent;
            this.lblNorm.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblNorm.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblNorm.Location = new System.Drawing.Point(9, 496);
            this.langRes1.SetLRSable(this.lblNorm, AlleVia.Common.LRSOption.loChildren);
            this.lblNorm.Name = "lblNorm";
            this.lblNorm.Size = new System.Drawing.Size(105, 21);
            this.lblNorm.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblNorm.TabIndex = 14;
            this.lblNorm.Text = "Standard:";
            // 
            // lblSpecification
            // 
            this.lblSpecification.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblSpecification.AutoSize = false;
            this.lblSpecification.BackColor = System.Drawing.Color.Transparent;
            this.lblSpecification.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblSpecification.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblSpecification.Location = new System.Drawing.Point(10, 464);
            this.langRes1.SetLRSable(this.lblSpecification, AlleVia.Common.LRSOption.loChildren);
            this.lblSpecification.Name = "lblSpecification";
            this.lblSpecification.Size = new System.Drawing.Size(104, 21);
            this.lblSpecification.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblSpecification.TabIndex = 13;
            this.lblSpecification.Text = "Specification:";
            // 
            // txtSpecification
            // 
            this.txtSpecification.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSpecification.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtSpecification.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.txtSpecification.Location = new System.Drawing.Point(120, 466);
            this.langRes1.SetLRSable(this.txtSpecification, AlleVia.Common.LRSOption.loText);
            this.txtSpecification.Name = "txtSpecification";
            this.txtSpecification.Size = new System.Drawing.Size(476, 15);
            this.txtSpecification.TabIndex = 12;
            // 
            // chkNewFiles
            // 
            this.chkNewFiles.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.chkNewFiles.BackColor = System.Drawing.Color.Transparent;
            this.chkNewFiles.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.chkNewFiles.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.chkNewFiles.Location = new System.Drawing.Point(433, 499);
            this.langRes1.SetLRSable(this.chkNewFiles, AlleVia.Common.LRSOption.loChildren);
            this.chkNewFiles.Name = "chkNewFiles";
            this.chkNewFiles.Size = new System.Drawing.Size(108, 16);
            this.chkNewFiles.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.chkNewFiles.TabIndex = 17;
            this.chkNewFiles.Text = "#Create new files";
            // 
            // chkMultiparts
            // 
            this.chkMultiparts.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.chkMultiparts.BackColor = System.Drawing.Color.Transparent;
            this.chkMultiparts.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.chkMultiparts.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.chkMultiparts.Location = new System.Drawing.Point(235, 499);
            this.langRes1.SetLRSable(this.chkMultiparts, AlleVia.Common.LRSOption.loChildren);
            this.chkMultiparts.Name = "chkMultiparts";
            this.chkMultiparts.Size = new System.Drawing.Size(138, 16);
            this.chkMultiparts.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.chkMultiparts.TabIndex = 19;
            this.chkMultiparts.Text = "#Create parent parts(s)";
            // 
            // ContextMenuContainerC1
            // 
            this.ContextMenuContainerC1.AntiAlias = true;
            this.ContextMenuContainerC1.Font = new System.Drawing.Font("Tahoma", 9F);
            this.ContextMenuContainerC1.IsMaximized = false;
            this.ContextMenuContainerC1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.cmCats,
            this.cmProps});
            this.ContextMenuContainerC1.Location = new System.Drawing.Point(159, 247);
            this.langRes1.SetLRSable(this.ContextMenuContainerC1, AlleVia.Common.LRSOption.loChildren);
            this.ContextMenuContainerC1.Name = "ContextMenuContainerC1";
            this.ContextMenuContainerC1.Size = new System.Drawing.Size(245, 25);
            this.ContextMenuContainerC1.Stretch = true;
            this.ContextMenuContainerC1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.ContextMenuContainerC1.TabIndex = 24;
            this.ContextMenuContainerC1.TabStop = false;
            this.ContextMenuContainerC1.Text = "ContextMenuContainerC1";
            // 
            // cmCats
            // 
            this.cmCats.AutoExpandOnClick = true;
            this.langRes1.SetLRSable(this.cmCats, AlleVia.Common.LRSOption.loNone);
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
            this.langRes1.SetLRSable(this.mitNewCat, AlleVia.Common.LRSOption.loChildren);
            this.mitNewCat.Name = "mitNewCat";
            this.mitNewCat.Text = "#";
            // 
            // mitRenameCat
            // 
            this.mitRenameCat.Command = this.cmdRenameCat;
            this.mitRenameCat.Enabled = false;
            this.mitRenameCat.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.mitRenameCat.ImageSmall = ((System.Drawing.Image)(resources.GetObject("mitRenameCat.ImageSmall")));
            this.langRes1.SetLRSable(this.mitRenameCat, AlleVia.Common.LRSOption.loChildren);
            this.mitRenameCat.Name = "mitRenameCat";
            this.mitRenameCat.Text = "#";
            // 
            // mitDeleteCat
            // 
            this.mitDeleteCat.Command = this.cmdRemoveCat;
            this.mitDeleteCat.Enabled = false;
            this.mitDeleteCat.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.mitDeleteCat.ImageSmall = ((System.Drawing.Image)(resources.GetObject("mitDeleteCat.ImageSmall")));
            this.langRes1.SetLRSable(this.mitDeleteCat, AlleVia.Common.LRSOption.loChildren);
            this.mitDeleteCat.Name = "mitDeleteCat";
            this.mitDeleteCat.Text = "#";
            // 
            // cmProps
            // 
            this.cmProps.AutoExpandOnClick = true;
            this.langRes1.SetLRSable(this.cmProps, AlleVia.Common.LRSOption.loNone);
            this.cmProps.Name = "cmProps";
            this.cmProps.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.mitAddChar,
            this.mitAddCustom,
            this.mitRemove});
            // 
            // mitAddChar
            // 
            this.mitAddChar.Command = this.cmdAddChar;
            this.mitAddChar.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.mitAddChar.ImageSmall = ((System.Drawing.Image)(resources.GetObject("mitAddChar.ImageSmall")));
            this.langRes1.SetLRSable(this.mitAddChar, AlleVia.Common.LRSOption.loChildren);
            this.mitAddChar.Name = "mitAddChar";
            this.mitAddChar.Text = "#";
            // 
            // mitAddCustom
            // 
            this.mitAddCustom.Command = this.cmdAddCustom;
            this.mitAddCustom.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.mitAddCustom.ImageSmall = ((System.Drawing.Image)(resources.GetObject("mitAddCustom.ImageSmall")));
            this.langRes1.SetLRSable(this.mitAddCustom, AlleVia.Common.LRSOption.loChildren);
            this.mitAddCustom.Name = "mitAddCustom";
            this.mitAddCustom.Text = "#";
            // 
            // mitRemove
            // 
            this.mitRemove.Command = this.cmdRemove;
            this.mitRemove.Enabled = false;
            this.mitRemove.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.mitRemove.ImageSmall = ((System.Drawing.Image)(resources.GetObject("mitRemove.ImageSmall")));
            this.langRes1.SetLRSable(this.mitRemove, AlleVia.Common.LRSOption.loChildren);
            this.mitRemove.Name = "mitRemove";
            this.mitRemove.Text = "#";
            // 
            // CatPropEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.Controls.Add(this.ContextMenuContainerC1);
            this.Controls.Add(this.chkMultiparts);
            this.Controls.Add(this.chkNewFiles);
            this.Controls.Add(this.cmbNorm);
            this.Controls.Add(this.lblNorm);
            this.Controls.Add(this.lblSpecification);
            this.Controls.Add(this.txtSpecification);
            this.Controls.Add(this.pnlCatProp);
            this.Controls.Add(this.tlbCatProp);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.loChildren);
            this.Name = "CatPropEditor";
            this.Size = new System.Drawing.Size(600, 518);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.tlbCatProp)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdNewCat)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdRenameCat)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdRemoveCat)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdAddChar)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdAddCustom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdRemove)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cmdNewFromInvContentCenterCat)).EndInit();
            this.pnlCatProp.ResumeLayout(false);
            this.grbProperties.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.fxgProps)).EndInit();
            this.grbCat.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ContextMenuContainerC1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// The setter detaches the old report's handlers before switching, so the previous report
		/// no longer updates this control; it rebinds even when the same report is assigned again.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual SingleLangEditReport Report 
		{
			get { return this.er; }
			set 
			{
				if(this.er!=null)
				{
					this.er.HeaderChanged -= new SingleLangEditReport.HeaderChangedEventHandler(OnHeaderChanged);
					this.er.MyCatVerChanged -= new SingleLangEditReport.MyCatVerChangedEventHandler(OnCatVerChanged);
				}
				this.er = value;
				if(this.er!=null)
				{
					this.er.HeaderChanged += new SingleLangEditReport.HeaderChangedEventHandler(OnHeaderChanged);
					this.er.MyCatVerChanged += new SingleLangEditReport.MyCatVerChangedEventHandler(OnCatVerChanged);
				}
				this.RebindReport();
			}
		}
		/// <summary>
		/// Casts between list index and enum, valid only with the ordering set up in the
		/// constructor.
		/// </summary>
		protected NORM_ID SelectedNorm
		{
			get { return (NORM_ID)this.cmbNorm.SelectedIndex; }
			set { this.cmbNorm.SelectedIndex = (int)value; }
		}
		public void RebindReport()
		{
			this.fxgProps.Report = this.er;
			// Uses the non-short-circuit |, so both sides are evaluated; the shared category list
			// is bound only when the report or the tree has no source yet, with catrep disabled
			// while its DataSource is set.
			if (this.catrep.DataSource == null | this.ctrCatEdit.Datasource_NEW==null)
			{
				this.catrep.Enabled = false;
				this.catrep.DataSource = SingleLangEditReport.Categories;
				this.ctrCatEdit.Datasource_NEW = this.catrep;
				this.catrep.Enabled = true;
			}
			// A pending content center category name is consumed once: it becomes the command text
			// and is cleared, so later rebinds don't apply it again.
			if(!String.IsNullOrEmpty(SingleLangEditReport.m_InvContentCenterSelCatStr))
			{
				cmdNewFromInvContentCenterCat.Visible = true;
				cmdNewFromInvContentCenterCat.Text = SingleLangEditReport.m_InvContentCenterSelCatStr;
				SingleLangEditReport.m_InvContentCenterSelCatStr = "";
			}
			// Without a report only the grid and tree binding happen; check boxes and header stay
			// as they are.
			if (this.er == null)
				return;
			if(er.Mapping == InputMappingType.ExtendExisting)
			{
				if(er?.SourceFiles?.Count > 0)
				{
					int i = er.SourceFiles.GetHashCode();
					// Same hash as the last pass means the same file set, so the boxes are left as
					// the user set them.
					if(i != _lastSFhash)
					{
						_lastSFhash = i;
						Boolean releasedOnly = true;
						Boolean newCatOnly = false;
						if(er?.SourceFiles?.Values != null)
						{
							// Any file not Released clears releasedOnly; a Released file that is
							// read-only on the file server sets newCatOnly.
							foreach(StdDocument sf in er?.SourceFiles?.Values)
							{
								if(sf.StatusID != STATUS.Released)
								{
									releasedOnly = false;
								}
								else
								{
									if(FileServer.IsReadOnly(sf.FilePath))
									{
										newCatOnly = true;
									}
								}
							}
						}
						else
						{
							// With no values, the files are treated as not all released.
							releasedOnly = false;
							newCatOnly = true;
						}
						// Example: one unreleased file and one released read-only file give
						// releasedOnly false, so both boxes are checked and locked whatever
						// newCatOnly holds.
						if(releasedOnly==false)
						{
							chkMultiparts.Checked = true;
							chkNewFiles.Checked = true;
							chkNewFiles.Enabled = false;
							chkMultiparts.Enabled = false;
						}
						else
						{
							chkMultiparts.Enabled = true;
							chkMultiparts.Checked = false;
							chkNewFiles.Enabled = true;
							// All released but some read-only: new files are forced and
							// editAllowed is cleared, so unchecking multiparts cannot unlock
							// chkNewFiles.
							if(newCatOnly==true)
							{
								chkNewFiles.Checked = true;
								chkNewFiles.Enabled = false;
								editAllowed=false;
							}
							else
							{
								chkNewFiles.Checked = true;
								chkNewFiles.Enabled = true;
							}
						}
					}
				}
			}
			else
			{
				// Mappings other than ExtendExisting always create new files without parent parts,
				// and both boxes are hidden.
				this.chkMultiparts.Checked = false;
				this.chkNewFiles.Checked = true;
				this.chkNewFiles.Visible = false;
				this.chkMultiparts.Visible = false;
			}
			// EditMode is the inverse of "create new files"; both flags are recomputed on every
			// rebind.
			BulkPartApp.EditMode = !chkNewFiles.Checked;
			BulkPartApp.CreateMulti = this.chkMultiparts.Checked;
			// Reloads the header into the controls, which also reselects the stored category
			// branch.
			OnHeaderChanged();
		}
		/// <summary>
		/// The grid writes its edits first, then the header fields; the result is always true. The
		/// standard is stored as its display text, which OnHeaderChanged matches when selecting it
		/// again.
		/// </summary>
		public bool UpdateReport(bool onPrev)
		{
			this.fxgProps.UpdateReport(onPrev);
			if (this.lastCatNode == null)
				this.er.rowHeader.strCatBranch = "";
			else
				this.er.rowHeader.strCatBranch = this.lastCatNode.CatBranch;
			this.er.rowHeader.strCatSpec = this.txtSpecification.Text;
			this.er.rowHeader.strNorm = Convert.ToString(this.cmbNorm.SelectedItem);
			this.er.UpdateHeader();
			return true;
		}
		#region Event handlers
		private void ctrCatEdit_AllowAddChanged(bool allow)
		{
			// Both new-category commands follow the tree's add permission.
			this.cmdNewCat.Enabled = allow;
			this.cmdNewFromInvContentCenterCat.Enabled = allow;
		}
		private void ctrCatEdit_AllowDeleteChanged(bool allow)
		{
			this.cmdRemoveCat.Enabled = allow;
		}
		private void ctrCatEdit_AllowEditChanged(bool allow, bool isEnd)
		{
			// At an end node rename follows allow. Elsewhere it is enabled only when allow holds
			// and the selected node is an ancestor of lastCatNode, or either node is missing: last
			// "A\B\C" with selection "A\B" passes, "A\D" does not. Any exception enables it.
			if (isEnd == true)
				this.cmdRenameCat.Enabled = allow;
			else
			{
				this.cmdRenameCat.Enabled = false;
				if (allow == true)
				{
					try 
					{
						if (this.lastCatNode == null || this.ctrCatEdit.SelectedNode == null || this.lastCatNode.TreeView ==null)
							this.cmdRenameCat.Enabled = true;
						else if (this.lastCatNode.CatBranch.StartsWith(this.ctrCatEdit.SelectedNode.CatBranch))
							this.cmdRenameCat.Enabled = true;
					}
					catch(Exception) 
					{
						this.cmdRenameCat.Enabled = true;
					} 
				}
			}
		}
		private void OnParentCategorySelected(CatNode cnode)
		{
			// Only a user node that is an ancestor of the last selection counts; NewCat is true
			// when the report was not yet its own category, otherwise the node's IsNewCreated is
			// copied.
			if (this.ctrCatEdit.IsUserNode(cnode) == true && this.lastCatNode != null && this.lastCatNode.CatBranch.StartsWith(cnode.CatBranch))
			{
				if (this.er.MyCat == false)
					this.er.NewCat = true;
				else
					this.er.NewCat = cnode.IsNewCreated;
				this.er.MyCat = true;
			}
		}
		private void OnStdCategorySelected(CatNode cnode)
		{
			if (this.bLoading == true)
				return;
			try
			{
				this.fxgProps.Redraw = false;
				this.lastCatNode = cnode;
				// Called before LoadCat replaces the category; exceptions are swallowed, and
				// finally always re-enables grid drawing.
				this.er.UpdateProps(false);
				this.er.LoadCat(cnode.ID);
				this.er.NewCat = false;
			}
			catch(Exception) {}
			finally
			{
				this.fxgProps.Redraw = true;
			}
		}
		private void OnUserCategorySelected(CatNode cnode)
		{
			if (this.bLoading == true)
				return;
			try
			{
				this.fxgProps.Redraw = false;
				this.lastCatNode = cnode;
				// A user category marks the report as its own category and version and loads
				// nothing.
				this.er.MyCatVer = true;
				if (this.er.MyCat == false)
					this.er.NewCat = true;
				else
					this.er.NewCat = cnode.IsNewCreated;
				this.er.MyCat = true;
			}
			catch(Exception) {}
			finally
			{
				this.fxgProps.Redraw = true;
			}
		}
		private void OnHeaderChanged()
		{
			this.bLoading = true;
			this.lastCatNode = this.ctrCatEdit.SelectNode(er.rowHeader.strCatBranch, true);
			this.txtSpecification.Text = this.er.rowHeader.strCatSpec;
			this.txtVersion.Text = CatVerAlias.GetVersionNodeText(this.er.rowHeader.guidCat,this.er.rowHeader.partVersion, false);
			this.txtVersion.Items.Clear();
			try
			{
				htCatVerAliases = CatVerAlias.GetCategoryAliases(this.er.rowHeader.guidCat);
				// If the alias lookup fails, the list stays empty and htCatVerAliases keeps its
				// previous table.
				foreach(string s in htCatVerAliases.Keys)
				{
					this.txtVersion.Items.Add(s);
				}
			}
			catch(System.Exception)
			{
			}
			this.cmbNorm.SelectedItem = this.er.rowHeader.strNorm;
			this.bLoading = false;
		}
		private void cmdAddChar_Click(object sender, System.EventArgs e)
		{
			// Characteristics require the report's own category version; pending edits are saved,
			// a distance characteristic in millimetres is added and the grid is rebound, which
			// resets the selection, so Remove is disabled.
			if (this.Report.CheckMyCatVer() == false)
				return;
			UpdateReport(false);
			int idProp = this.er.DataSource.AddChar(UnitMan.UnitClassToString(UNIT_CLASS.uccDistance), UnitMan.UnitToString(UNIT_CLASS.uccDistance, UNIT.MM, Language.English), "", false).idProp;
			this.RebindReport();
			this.cmdRemove.Enabled=false;
		}
		private void cmdAddCustom_Click(object sender, System.EventArgs e)
		{
			// Custom properties skip the CheckMyCatVer test that characteristics need.
			UpdateReport(false);
			int idProp = this.er.DataSource.AddCustom(true).idProp;
			this.RebindReport();
			this.cmdRemove.Enabled=false;
		}
		private void cmdNewCat_Click(object sender, System.EventArgs e)
		{
			// An empty name is passed here, while the content center command passes its text as
			// the name.
			ctrCatEdit.AddCategoryToSelected("");
		}
		private void cmdNewFromInvContentCenterCat_Click(object sender, EventArgs e)
		{
			ctrCatEdit.AddCategoryToSelected(cmdNewFromInvContentCenterCat.Text);
		}
		private void cmdRenameCat_Click(object sender, System.EventArgs e)
		{
			ctrCatEdit.EditSelectedCategory();
		}
		private void cmdRemoveCat_Click(object sender, System.EventArgs e)
		{
			ctrCatEdit.DeleteSelectedCategory();
		}
		/// <summary>
		/// Text is resolved first as a known alias, then parsed as a version, and otherwise offered
		/// as a new alias for the current part version. E.g. "Rev A", neither alias nor version, is
		/// bound to the current version after confirmation.
		/// </summary>
		private void txtVersion_Leave(object sender, EventArgs e) 
		{
			if(er == null)
				return;
			SmapVersion ver = null;
			if(htCatVerAliases.ContainsKey(this.txtVersion.Text) == true)
			{
				ver = new SmapVersion(Convert.ToInt32(htCatVerAliases[this.txtVersion.Text]));
			}
			else
			{
				try
				{
					ver = new SmapVersion(this.txtVersion.Text);
				}
				catch(Exception f)
				{   //new unknown alias
					// After either Yes outcome ver equals the stored version, so the later
					// comparison returns unless partVersion is empty; on No the error is logged
					// and the text reverted.
					ver = new SmapVersion(this.er.rowHeader.partVersion);
					string alias = this.txtVersion.Text;
					if(MsgBox.Create().Show(string.Format(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaConfirmCreateCatVerAlias", "#<bpaConfirmCreateCatVerAlias>"], alias, ver.ToString()), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, LogMan.strApp) == DialogResult.Yes)
					{
						if(CatVerAlias.IsValidAlias(alias, er.rowHeader.guidCat,ver.ToInteger() )==true)
						{
							CatVerAlias.SetAlias(alias, er.rowHeader.guidCat, ver.ToInteger());
							htCatVerAliases = CatVerAlias.GetCategoryAliases(this.er.rowHeader.guidCat);
						}
						else
						{
                            MsgBox.Create().Show(LocalLRS.GetStr("strInvalidCategoryVarsionAlias", "#<strInvalidCategoryVarsionAlias>", Language.English) + "\r\n\r\n'" + alias + "'",
								MessageBoxIcon.Exclamation,
								LogMan.strApp);
							this.txtVersion.Text = this.er.rowHeader.partVersion;
						}
				
				}
				else
				{
						BulkPartApp.lm.Log(f, LogMan.LOG_MODE.ALL);
						this.txtVersion.Text = this.er.rowHeader.partVersion;
						return;
					}
				}
			}
			try
			{
				// With no stored version the new one is taken without questions and the version
				// becomes the report's own.
				if (this.er.rowHeader.partVersion.Length == 0)
				{
					this.er.rowHeader.partVersion = ver.ToString();
					this.Report.MyCatVer = true;
				}
				else
				{
					if (ver.Equals(new SmapVersion(this.er.rowHeader.partVersion)))
						return;
					// Changing the version of a category version the report does not own needs
					// confirmation; declining restores the shown text.
					if (this.Report.MyCatVer == false && this.er.rowHeader.partVersion.Length > 0)
					{
						if (MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "peConfirmVersionChange",
							 "#<peConfirmVersionChange>"], MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, LogMan.strApp) != DialogResult.Yes)
						{
							this.txtVersion.Text = CatVerAlias.GetVersionNodeText(this.er.rowHeader.guidCat, this.er.rowHeader.partVersion, false);                   
							return;
						}
					}
					// A negative id means this branch has no such version in the database, so it
					// becomes the report's own; otherwise the user can load the existing category.
					int catID = DBCat.GetCatID_bybranchver(FileServer.TrimSlash(this.lastCatNode.CatBranch), ver.ToInteger());
					if (catID < 0)
						this.Report.MyCatVer = true;
					else
					{
						if (MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "peVersionAlreadyInDB",
							"#<peVersionAlreadyInDB>"] + "\r\n\r\n" + ver.ToString(), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, LogMan.strApp) != DialogResult.Yes)
						{
							this.txtVersion.Text = this.er.rowHeader.partVersion;
							return;
						}
						this.er.LoadCat(catID);
					}
					this.er.rowHeader.partVersion = ver.ToString();
				}
			}
			catch (System.Exception f)
			{
				BulkPartApp.lm.Log(f, LogMan.LOG_MODE.ALL);
			}
		}
		private void txtVersion_KeyPress(object sender, KeyPressEventArgs e)
		{
			// Enter commits like leaving the field; a later Leave finds the version already stored
			// and returns early.
			if (e.KeyChar.ToString() == "\r")
				txtVersion_Leave(sender, e);
		}
		private void fxgProps_PropSelected(PROP_CLASS nPropClass)
		{
			// Only these property classes can be removed; selecting any other disables the
			// command.
			switch (nPropClass)
			{
				case PROP_CLASS.VARIABLE:
				case PROP_CLASS.SMAPINT:
				case PROP_CLASS.SMAPVAR:
				case PROP_CLASS.SMAP:
				case PROP_CLASS.CUSTOM:
					this.cmdRemove.Enabled = true;
					break;
				default:
					this.cmdRemove.Enabled = false;
					break;
			}
		}
		private void cmdRemove_Click(object sender, System.EventArgs e)
		{
			if (this.fxgProps.SelectedProp == null)
				return;
			// SMAP-related classes need the own-version check, while CUSTOM is removed without it.
			switch ((PROP_CLASS)(short)this.fxgProps.SelectedProp._nPropClass)
			{
				case PROP_CLASS.VARIABLE:
				case PROP_CLASS.SMAPINT:
				case PROP_CLASS.SMAPVAR:
				case PROP_CLASS.SMAP:
					if (this.Report.CheckMyCatVer() == false)
						return;
					break;
			}
			// The id is read before UpdateReport; a failed delete is swallowed, and unlike the add
			// handlers no rebind follows.
			int idProp = this.fxgProps.SelectedProp._idProp;
			UpdateReport(false);
			try
			{
				this.Report.DataSource.DeleteProp(idProp);
			}
			catch (System.Exception) { }
			this.cmdRemove.Enabled = false;
		}
		private void OnCatVerChanged(bool myCatVer)
		{
			// Specification and standard are editable only while the category version belongs to
			// the report.
			this.txtSpecification.ReadOnly = !myCatVer;
			this.cmbNorm.Enabled = myCatVer;
		}
		#endregion

		private void grbProperties_MouseDown(object sender, MouseEventArgs e)
		{
			// A right click on the group box is forwarded to the grid as a left click.
			if (e.Button == System.Windows.Forms.MouseButtons.Right)
			{
				this.fxgProps.ClickLeft(e);
			}
		}

		private void chkEditMode_CheckedChanged(object sender, System.EventArgs e)
		{
			BulkPartApp.EditMode = !chkNewFiles.Checked; 
		}
		private void chkMultiparts_CheckedChanged(Object sender, EventArgs e)
		{	
			// Parent parts require new files, so chkNewFiles is checked and locked; unchecking
			// unlocks it only while editAllowed holds.
			if(chkMultiparts.Checked == true)
			{
				this.chkNewFiles.Checked=true;
				chkNewFiles.Enabled = false;
			}
			else if(editAllowed==true)
			{
				chkNewFiles.Enabled = true;
			}
			BulkPartApp.CreateMulti = chkMultiparts.Checked; 
		}
	
}
}
