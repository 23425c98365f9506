using System;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base.Controls.ToolTip;

namespace AlleVia.SMAP.BulkPartAdder.Inventor
{
	[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	public partial class InventorContentCenterForm : Form
	{
		public InventorContentCenterForm()
		{
			FormClosing += new FormClosingEventHandler(contentCenterForm_Closing);
			Shown += new EventHandler(contentCenterForm_Shown);
			InitializeComponent();
			detailedListMenuItem.Click += new EventHandler(detailedListMenuItem_Click);
			listMenuItem.Click += new EventHandler(listMenuItem_Click);
			thumbnailsMenuItem.Click += new EventHandler(thumbnailsMenuItem_Click);
			tableDataGridView.RowHeaderMouseDoubleClick += new DataGridViewCellMouseEventHandler(tableDataGridView_RowHeaderMouseDoubleClick);
			familyListView.SelectedIndexChanged += new EventHandler(familyListView_SelectedIndexChanged);
			familyListView.MouseDown += new MouseEventHandler(familyListView_MouseDown);
			familiesSplitContainer.SplitterMoved += new SplitterEventHandler(familiesSplitContainer_SplitterCMoved);
			mainSplitContainer.SplitterMoved += new SplitterEventHandler(mainSplitContainer_SplitterCMoved);
			categoriesTreeView.MouseDown += new MouseEventHandler(categoriesTreeView_MouseDown);
			generateButton.Click += new EventHandler(okButton_Click);
			cancelButton.Click += new EventHandler(cancelButton_Click);
		}
		#region Windows Form Designer generated code

		//Form overrides dispose to clean up the component list.
		[global::System.Diagnostics.DebuggerNonUserCode()]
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

		private System.ComponentModel.IContainer components;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[global::System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InventorContentCenterForm));
			System.Windows.Forms.TreeNode treeNode2 = new System.Windows.Forms.TreeNode("Loading...");
			this.Panel1 = new AbsolutePanelC();
			this.onlyCheckedCheckBox = new AlleVia.SMAP.Base.Controls.ToolTip.CheckBox();
			this.Label3 = new LabelC();
			this.generateButton = new ButtonC();
			this.cancelButton = new ButtonC();
			this.categoriesTreeView = new System.Windows.Forms.TreeView();
			this.categoriesTreeViewImageList = new System.Windows.Forms.ImageList(this.components);
			this.mainSplitContainer = new System.Windows.Forms.SplitContainer();
			this.categoryViewHeader = new AbsolutePanelC();
			this.categoryViewHeaderLbl = new LabelC();
			this.familiesSplitContainer = new System.Windows.Forms.SplitContainer();
			this.familyListViewLoadingLabel = new LabelC();
			this.familyListView = new System.Windows.Forms.ListView();
			this.familyListViewImageListBig = new System.Windows.Forms.ImageList(this.components);
			this.familyListViewImageList = new System.Windows.Forms.ImageList(this.components);
			this.familyViewHeader = new AbsolutePanelC();
			this.familyViewHeaderLbl = new LabelC();
			this.layoutMenuStrip = new System.Windows.Forms.MenuStrip();
			this.layoutMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.thumbnailsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.listMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.detailedListMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.Panel2 = new AbsolutePanelC();
			this.familyGridViewLoadingLabel = new LabelC();
			this.tableDataGridView = new System.Windows.Forms.DataGridView();
			this.tableViewHeader = new AbsolutePanelC();
			this.tableViewHeaderLbl = new LabelC();
			this.Panel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.mainSplitContainer).BeginInit();
			this.mainSplitContainer.Panel1.SuspendLayout();
			this.mainSplitContainer.Panel2.SuspendLayout();
			this.mainSplitContainer.SuspendLayout();
			this.categoryViewHeader.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.familiesSplitContainer).BeginInit();
			this.familiesSplitContainer.Panel1.SuspendLayout();
			this.familiesSplitContainer.Panel2.SuspendLayout();
			this.familiesSplitContainer.SuspendLayout();
			this.familyViewHeader.SuspendLayout();
			this.layoutMenuStrip.SuspendLayout();
			this.Panel2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.tableDataGridView).BeginInit();
			this.tableViewHeader.SuspendLayout();
			this.SuspendLayout();
			// 
			// Panel1
			// 
			this.Panel1.Controls.Add(this.onlyCheckedCheckBox);
			this.Panel1.Controls.Add(this.Label3);
			this.Panel1.Controls.Add(this.generateButton);
			this.Panel1.Controls.Add(this.cancelButton);
			this.Panel1.DisabledBackColor = System.Drawing.Color.Empty;
			this.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.Panel1.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.Panel1.Location = new System.Drawing.Point(0, 518);
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new System.Drawing.Size(992, 50);
			this.Panel1.TabIndex = 12;
			// 
			// onlyCheckedCheckBox
			// 
			this.onlyCheckedCheckBox.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.onlyCheckedCheckBox.Appearance = System.Windows.Forms.Appearance.Normal;
			this.onlyCheckedCheckBox.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.onlyCheckedCheckBox.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.onlyCheckedCheckBox.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.onlyCheckedCheckBox.ImageIndex = -1;
			this.onlyCheckedCheckBox.ImageList = null;
			this.onlyCheckedCheckBox.Location = new System.Drawing.Point(716, 19);
			this.onlyCheckedCheckBox.Name = "onlyCheckedCheckBox";
			this.onlyCheckedCheckBox.Size = new System.Drawing.Size(87, 16);
			this.onlyCheckedCheckBox.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.onlyCheckedCheckBox.TabIndex = 4;
			this.onlyCheckedCheckBox.Text = "To generate only selected members (shown in bottom left grid) of given Content Center Part, please select Only selected checkbox. Alternatively you can generate only one part by double clicking given row header." + 
    "By default will be generated all members of given Part." ;
			this.onlyCheckedCheckBox.ToolTipText = "";
			// 
			// Label3
			// 
			this.Label3.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.Label3.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.Label3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.Label3.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.Label3.Location = new System.Drawing.Point(4, 12);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(673, 29);
			this.Label3.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.Label3.TabIndex = 1;
			this.Label3.Text = resources.GetString("Label3.Text");
			// 
			// generateButton
			// 
			this.generateButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.generateButton.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.generateButton.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
			this.generateButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.generateButton.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.generateButton.Location = new System.Drawing.Point(824, 15);
			this.generateButton.Name = "generateButton";
			this.generateButton.Size = new System.Drawing.Size(75, 23);
			this.generateButton.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.generateButton.TabIndex = 5;
			this.generateButton.Text = "OK";
			// 
			// cancelButton
			// 
			this.cancelButton.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.cancelButton.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.cancelButton.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
			this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cancelButton.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.cancelButton.Location = new System.Drawing.Point(905, 15);
			this.cancelButton.Name = "cancelButton";
			this.cancelButton.Size = new System.Drawing.Size(75, 23);
			this.cancelButton.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cancelButton.TabIndex = 6;
			this.cancelButton.Text = "Cancel";
			// 
			// categoriesTreeView
			// 
			this.categoriesTreeView.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.categoriesTreeView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.categoriesTreeView.ImageIndex = 0;
			this.categoriesTreeView.ImageList = this.categoriesTreeViewImageList;
			this.categoriesTreeView.Location = new System.Drawing.Point(0, 20);
			this.categoriesTreeView.Name = "categoriesTreeView";
			treeNode2.Name = "Node0";
			treeNode2.Text = "Loading...";
			this.categoriesTreeView.Nodes.AddRange(new System.Windows.Forms.TreeNode[] {
			treeNode2});
			this.categoriesTreeView.SelectedImageIndex = 0;
			this.categoriesTreeView.Size = new System.Drawing.Size(239, 497);
			this.categoriesTreeView.TabIndex = 0;
			// 
			// categoriesTreeViewImageList
			// 
			this.categoriesTreeViewImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.categoriesTreeViewImageList.ImageSize = new System.Drawing.Size(16, 16);
			this.categoriesTreeViewImageList.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// mainSplitContainer
			// 
			this.mainSplitContainer.Anchor = (System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
			this.mainSplitContainer.BackColor = System.Drawing.SystemColors.Control;
			this.mainSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
			this.mainSplitContainer.Location = new System.Drawing.Point(1, 1);
			this.mainSplitContainer.Name = "mainSplitContainer";
			// 
			// mainSplitContainer.Panel1
			// 
			this.mainSplitContainer.Panel1.Controls.Add(this.categoriesTreeView);
			this.mainSplitContainer.Panel1.Controls.Add(this.categoryViewHeader);
			// 
			// mainSplitContainer.Panel2
			// 
			this.mainSplitContainer.Panel2.Controls.Add(this.familiesSplitContainer);
			this.mainSplitContainer.Size = new System.Drawing.Size(990, 522);
			this.mainSplitContainer.SplitterDistance = 239;
			this.mainSplitContainer.TabIndex = 17;
			this.mainSplitContainer.TabStop = false;
			// 
			// categoryViewHeader
			// 
			this.categoryViewHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.categoryViewHeader.Controls.Add(this.categoryViewHeaderLbl);
			this.categoryViewHeader.DisabledBackColor = System.Drawing.Color.Empty;
			this.categoryViewHeader.Dock = System.Windows.Forms.DockStyle.Top;
			this.categoryViewHeader.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.categoryViewHeader.Location = new System.Drawing.Point(0, 0);
			this.categoryViewHeader.Name = "categoryViewHeader";
			this.categoryViewHeader.Size = new System.Drawing.Size(239, 21);
			this.categoryViewHeader.TabIndex = 0;
			// 
			// categoryViewHeaderLbl
			// 
			this.categoryViewHeaderLbl.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.categoryViewHeaderLbl.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.categoryViewHeaderLbl.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.categoryViewHeaderLbl.Location = new System.Drawing.Point(0, 3);
			this.categoryViewHeaderLbl.Name = "categoryViewHeaderLbl";
			this.categoryViewHeaderLbl.Size = new System.Drawing.Size(72, 16);
			this.categoryViewHeaderLbl.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.categoryViewHeaderLbl.TabIndex = 0;
			this.categoryViewHeaderLbl.Text = "Category View";
			// 
			// familiesSplitContainer
			// 
			this.familiesSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
			this.familiesSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
			this.familiesSplitContainer.Location = new System.Drawing.Point(0, 0);
			this.familiesSplitContainer.Name = "familiesSplitContainer";
			this.familiesSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal;
			// 
			// familiesSplitContainer.Panel1
			// 
			this.familiesSplitContainer.Panel1.Controls.Add(this.familyListViewLoadingLabel);
			this.familiesSplitContainer.Panel1.Controls.Add(this.familyListView);
			this.familiesSplitContainer.Panel1.Controls.Add(this.familyViewHeader);
			// 
			// familiesSplitContainer.Panel2
			// 
			this.familiesSplitContainer.Panel2.Controls.Add(this.Panel2);
			this.familiesSplitContainer.Panel2.Controls.Add(this.tableViewHeader);
			this.familiesSplitContainer.Size = new System.Drawing.Size(747, 522);
			this.familiesSplitContainer.SplitterDistance = 325;
			this.familiesSplitContainer.TabIndex = 0;
			this.familiesSplitContainer.TabStop = false;
			// 
			// familyListViewLoadingLabel
			// 
			this.familyListViewLoadingLabel.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.familyListViewLoadingLabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.familyListViewLoadingLabel.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.familyListViewLoadingLabel.Location = new System.Drawing.Point(3, 26);
			this.familyListViewLoadingLabel.Name = "familyListViewLoadingLabel";
			this.familyListViewLoadingLabel.Size = new System.Drawing.Size(51, 16);
			this.familyListViewLoadingLabel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.familyListViewLoadingLabel.TabIndex = 3;
			this.familyListViewLoadingLabel.Text = "Loading...";
            this.familyListViewLoadingLabel.Visible = false;
			// 
			// familyListView
			// 
			this.familyListView.Anchor = (System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
			this.familyListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.familyListView.FullRowSelect = true;
			this.familyListView.HideSelection = false;
			this.familyListView.LargeImageList = this.familyListViewImageListBig;
			this.familyListView.Location = new System.Drawing.Point(0, 20);
			this.familyListView.MultiSelect = false;
			this.familyListView.Name = "familyListView";
			this.familyListView.ShowGroups = false;
			this.familyListView.Size = new System.Drawing.Size(747, 304);
			this.familyListView.SmallImageList = this.familyListViewImageList;
			this.familyListView.TabIndex = 1;
			this.familyListView.UseCompatibleStateImageBehavior = false;
			this.familyListView.View = System.Windows.Forms.View.List;
			// 
			// familyListViewImageListBig
			// 
			this.familyListViewImageListBig.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
			this.familyListViewImageListBig.ImageSize = new System.Drawing.Size(48, 36);
			this.familyListViewImageListBig.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// familyListViewImageList
			// 
			this.familyListViewImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
			this.familyListViewImageList.ImageSize = new System.Drawing.Size(16, 16);
			this.familyListViewImageList.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// familyViewHeader
			// 
			this.familyViewHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.familyViewHeader.Controls.Add(this.familyViewHeaderLbl);
			this.familyViewHeader.Controls.Add(this.layoutMenuStrip);
			this.familyViewHeader.DisabledBackColor = System.Drawing.Color.Empty;
			this.familyViewHeader.Dock = System.Windows.Forms.DockStyle.Top;
			this.familyViewHeader.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.familyViewHeader.Location = new System.Drawing.Point(0, 0);
			this.familyViewHeader.Name = "familyViewHeader";
			this.familyViewHeader.Size = new System.Drawing.Size(747, 27);
			this.familyViewHeader.TabIndex = 1;
			// 
			// familyViewHeaderLbl
			// 
			this.familyViewHeaderLbl.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.familyViewHeaderLbl.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.familyViewHeaderLbl.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.familyViewHeaderLbl.Location = new System.Drawing.Point(0, 3);
			this.familyViewHeaderLbl.Name = "familyViewHeaderLbl";
			this.familyViewHeaderLbl.Size = new System.Drawing.Size(0, 0);
			this.familyViewHeaderLbl.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.familyViewHeaderLbl.TabIndex = 1;
			// 
			// layoutMenuStrip
			// 
			this.layoutMenuStrip.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.layoutMenuStrip.BackColor = System.Drawing.SystemColors.ControlLight;
			this.layoutMenuStrip.Dock = System.Windows.Forms.DockStyle.None;
			this.layoutMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.layoutMenuItem});
			this.layoutMenuStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table;
			this.layoutMenuStrip.Location = new System.Drawing.Point(704, -2);
			this.layoutMenuStrip.Name = "layoutMenuStrip";
			this.layoutMenuStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
			this.layoutMenuStrip.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
			this.layoutMenuStrip.Size = new System.Drawing.Size(32, 24);
			this.layoutMenuStrip.Stretch = false;
			this.layoutMenuStrip.TabIndex = 1;
			this.layoutMenuStrip.Text = "\"\"";
			// 
			// layoutMenuItem
			// 
			this.layoutMenuItem.BackColor = System.Drawing.SystemColors.Control;
			this.layoutMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.layoutMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.thumbnailsMenuItem,
			this.listMenuItem,
			this.detailedListMenuItem});
			this.layoutMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("layoutMenuItem.Image")));
			this.layoutMenuItem.Name = "layoutMenuItem";
			this.layoutMenuItem.Padding = new System.Windows.Forms.Padding(3, 0, 3, 0);
			this.layoutMenuItem.Size = new System.Drawing.Size(26, 20);
			this.layoutMenuItem.Text = "Layout";
            // 
            // thumbnailsMenuItem
            // 
            this.thumbnailsMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.thumbnailsMenuItem.Name = "thumbnailsMenuItem";
			this.thumbnailsMenuItem.ShowShortcutKeys = false;
			this.thumbnailsMenuItem.Size = new System.Drawing.Size(131, 22);
			this.thumbnailsMenuItem.Text = "Thumbnails";
			// 
			// listMenuItem
			// 
			this.listMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.listMenuItem.Name = "listMenuItem";
			this.listMenuItem.ShowShortcutKeys = false;
			this.listMenuItem.Size = new System.Drawing.Size(131, 22);
			this.listMenuItem.Text = "List";
			// 
			// detailedListMenuItem
			// 
			this.detailedListMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.detailedListMenuItem.Name = "detailedListMenuItem";
			this.detailedListMenuItem.ShowShortcutKeys = false;
			this.detailedListMenuItem.Size = new System.Drawing.Size(131, 22);
			this.detailedListMenuItem.Text = "Detailed List";
			// 
			// Panel2
			// 
			this.Panel2.Anchor = (System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
			this.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Panel2.Controls.Add(this.familyGridViewLoadingLabel);
			this.Panel2.Controls.Add(this.tableDataGridView);
			this.Panel2.DisabledBackColor = System.Drawing.Color.Empty;
			this.Panel2.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.Panel2.Location = new System.Drawing.Point(0, 20);
			this.Panel2.Name = "Panel2";
			this.Panel2.Size = new System.Drawing.Size(747, 168);
			this.Panel2.TabIndex = 3;
			// 
			// familyGridViewLoadingLabel
			// 
			this.familyGridViewLoadingLabel.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.familyGridViewLoadingLabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.familyGridViewLoadingLabel.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.familyGridViewLoadingLabel.Location = new System.Drawing.Point(3, 4);
			this.familyGridViewLoadingLabel.Name = "familyGridViewLoadingLabel";
			this.familyGridViewLoadingLabel.Size = new System.Drawing.Size(51, 16);
			this.familyGridViewLoadingLabel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.familyGridViewLoadingLabel.TabIndex = 1;
			this.familyGridViewLoadingLabel.Text = "Loading...";
			this.familyGridViewLoadingLabel.Visible = false;
			// 
			// tableDataGridView
			// 
			this.tableDataGridView.AllowUserToAddRows = false;
			this.tableDataGridView.AllowUserToDeleteRows = false;
			this.tableDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.tableDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.tableDataGridView.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tableDataGridView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
			this.tableDataGridView.Location = new System.Drawing.Point(0, 0);
			this.tableDataGridView.Name = "tableDataGridView";
			this.tableDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.tableDataGridView.Size = new System.Drawing.Size(745, 166);
			this.tableDataGridView.TabIndex = 2;
			// 
			// tableViewHeader
			// 
			this.tableViewHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.tableViewHeader.Controls.Add(this.tableViewHeaderLbl);
			this.tableViewHeader.DisabledBackColor = System.Drawing.Color.Empty;
			this.tableViewHeader.Dock = System.Windows.Forms.DockStyle.Top;
			this.tableViewHeader.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.tableViewHeader.Location = new System.Drawing.Point(0, 0);
			this.tableViewHeader.Name = "tableViewHeader";
			this.tableViewHeader.Size = new System.Drawing.Size(747, 22);
			this.tableViewHeader.TabIndex = 2;
			// 
			// tableViewHeaderLbl
			// 
			this.tableViewHeaderLbl.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.tableViewHeaderLbl.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.tableViewHeaderLbl.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.tableViewHeaderLbl.Location = new System.Drawing.Point(0, 3);
			this.tableViewHeaderLbl.Name = "tableViewHeaderLbl";
			this.tableViewHeaderLbl.Size = new System.Drawing.Size(0, 0);
			this.tableViewHeaderLbl.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.tableViewHeaderLbl.TabIndex = 0;
			// 
			// InventorContentCenterForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96.0F, 96.0F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(992, 568);
			this.Controls.Add(this.mainSplitContainer);
			this.Controls.Add(this.Panel1);
			this.MainMenuStrip = this.layoutMenuStrip;
			this.MinimumSize = new System.Drawing.Size(1000, 500);
			this.Name = "InventorContentCenterForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Content Center XXX";
			this.Panel1.ResumeLayout(false);
			this.Panel1.PerformLayout();
			this.mainSplitContainer.Panel1.ResumeLayout(false);
			this.mainSplitContainer.Panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)this.mainSplitContainer).EndInit();
			this.mainSplitContainer.ResumeLayout(false);
			this.categoryViewHeader.ResumeLayout(false);
			this.categoryViewHeader.PerformLayout();
			this.familiesSplitContainer.Panel1.ResumeLayout(false);
			this.familiesSplitContainer.Panel1.PerformLayout();
			this.familiesSplitContainer.Panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)this.familiesSplitContainer).EndInit();
			this.familiesSplitContainer.ResumeLayout(false);
			this.familyViewHeader.ResumeLayout(false);
			this.familyViewHeader.PerformLayout();
			this.layoutMenuStrip.ResumeLayout(false);
			this.layoutMenuStrip.PerformLayout();
			this.Panel2.ResumeLayout(false);
			this.Panel2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)this.tableDataGridView).EndInit();
			this.tableViewHeader.ResumeLayout(false);
			this.tableViewHeader.PerformLayout();
			this.ResumeLayout(false);
		}
		#endregion
		internal ListViewItem m_familiesListViewLastSelItem;
		internal ButtonC cancelButton;
		internal ButtonC generateButton;
		internal TreeView categoriesTreeView;
		internal SplitContainer mainSplitContainer;
		internal AbsolutePanelC Panel1;
		internal AbsolutePanelC categoryViewHeader;
		internal AbsolutePanelC familyViewHeader;
		internal SplitContainer familiesSplitContainer;
		internal AbsolutePanelC tableViewHeader;
		internal ListView familyListView;
		internal LabelC categoryViewHeaderLbl;
		internal LabelC familyViewHeaderLbl;
		internal LabelC tableViewHeaderLbl;
		internal ImageList categoriesTreeViewImageList;
		internal ImageList familyListViewImageList;
		internal DataGridView tableDataGridView;
		internal AbsolutePanelC Panel2;
		internal LabelC familyGridViewLoadingLabel;
		internal LabelC familyListViewLoadingLabel;
		internal LabelC Label3;
        internal AlleVia.SMAP.Base.Controls.ToolTip.CheckBox onlyCheckedCheckBox;
        internal MenuStrip layoutMenuStrip;
		internal ToolStripMenuItem layoutMenuItem;
		internal ToolStripMenuItem thumbnailsMenuItem;
		internal ToolStripMenuItem listMenuItem;
		internal ToolStripMenuItem detailedListMenuItem;
		internal ImageList familyListViewImageListBig;
	}
}
