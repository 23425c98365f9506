/*
 * Shows one level of a visual-node hierarchy from a VisNavReport as an icon list. Above the list
 * sit a path box, level-up and top-level buttons and a norms drop-down. Rebind reloads the
 * children of a parent node, draws each node's tile, fills the norm items and then runs
 * OnSelectedNodeChanged. That method compares the current node, ID and BranchVer with the last
 * recorded values and raises only the events whose value changed. The report's EndLoadData rebinds
 * the current level, so toggling a norm reloads the report and then the list.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using AlleVia.Common.UserInterfaces.Controls;
using DevComponents.DotNetBar.Controls;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Base;
using VisNavSet = AlleVia.SMAP.Document.VisNavSet;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Controls.WinWrap;

namespace AlleVia.SMAP.Controls
{
	[ToolboxItem(true)]
	/// <summary>
	/// List based view navigator control.
	/// </summary>
	public class VisNavControl : ControlC, I_CategoryViewer_NEW, I_ReportViewer
	{

		#region editor's parts
		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// Designer layout: paNavig is docked at the top with the norms button, the read-only path
		/// box and the two level buttons, which stay disabled until Rebind moves below the root;
		/// paVisual fills the rest with the single-select list view, whose large icons come from
		/// imView at 90x64.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent() {
			components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(VisNavControl));
			this.paNavig = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
			this.btnNorms = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
			this.ButtonItem1 = new DevComponents.DotNetBar.ButtonItem();
			this.btnLevelTop = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
			this.txNavig = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
			this.btnLevelUp = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
			this.cmNorms = new System.Windows.Forms.ContextMenu();
			this.imSigns = new System.Windows.Forms.ImageList(components);
			this.paVisual = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
			this.lvLevel = new AlleVia.SMAP.Controls.WinWrap.ListView();
			this.imView = new System.Windows.Forms.ImageList(components);
			this.tmEmptySel = new System.Windows.Forms.Timer(components);
			this.imBackground = new System.Windows.Forms.ImageList(components);
			this.dvNorm = new System.Data.DataView();
			this.ttVN = new System.Windows.Forms.ToolTip(components);
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			this.paNavig.SuspendLayout();
			this.paVisual.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dvNorm)).BeginInit();
			this.SuspendLayout();
			// 
			// langRes1
			// 
			this.langRes1.ControlClass = "VisNavControl";
			// 
			// paNavig
			// 
			this.paNavig.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.paNavig.Controls.Add(this.btnNorms);
			this.paNavig.Controls.Add(this.btnLevelTop);
			this.paNavig.Controls.Add(this.txNavig);
			this.paNavig.Controls.Add(this.btnLevelUp);
			this.paNavig.DisabledBackColor = Color.Empty;
			this.paNavig.Dock = System.Windows.Forms.DockStyle.Top;
			this.paNavig.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.paNavig.Location = new System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.paNavig, AlleVia.Common.LRSOption.Enabled);
			this.paNavig.Name = "paNavig";
			this.paNavig.Size = new System.Drawing.Size(254, 28);
			this.paNavig.TabIndex = 1;
			// 
			// btnNorms
			// 
			this.btnNorms.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnNorms.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueOrb;
			this.btnNorms.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.btnNorms.Image = ((System.Drawing.Image)(resources.GetObject("btnNorms.Image")));
			this.btnNorms.ImagePosition = DevComponents.DotNetBar.eImagePosition.Right;
			this.btnNorms.Location = new System.Drawing.Point(3, 3);
			this.langRes1.SetLRSable(this.btnNorms, AlleVia.Common.LRSOption.Enabled);
			this.btnNorms.Name = "btnNorms";
			this.btnNorms.Size = new System.Drawing.Size(35, 20);
			this.btnNorms.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.btnNorms.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.ButtonItem1});
			this.btnNorms.TabIndex = 4;
			// 
			// ButtonItem1
			// 
			this.ButtonItem1.GlobalItem = false;
			this.langRes1.SetLRSable(this.ButtonItem1, AlleVia.Common.LRSOption.Enabled);
			this.ButtonItem1.Name = "ButtonItem1";
			this.ButtonItem1.Text = "ButtonItem1";
			// 
			// btnLevelTop
			// 
			this.btnLevelTop.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnLevelTop.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnLevelTop.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueOrb;
			this.btnLevelTop.Enabled = false;
			this.btnLevelTop.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnLevelTop.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.btnLevelTop.Image = ((System.Drawing.Image)(resources.GetObject("btnLevelTop.Image")));
			this.btnLevelTop.Location = new System.Drawing.Point(228, 3);
			this.langRes1.SetLRSable(this.btnLevelTop, AlleVia.Common.LRSOption.Enabled);
			this.btnLevelTop.Name = "btnLevelTop";
			this.btnLevelTop.Size = new System.Drawing.Size(20, 20);
			this.btnLevelTop.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.btnLevelTop.TabIndex = 1;
			this.btnLevelTop.Tooltip = "#Top Level";
			this.btnLevelTop.ToolTipText = "#Top Level";
			// 
			// txNavig
			// 
			this.txNavig.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.txNavig.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.txNavig.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.txNavig.Location = new System.Drawing.Point(44, 3);
			this.langRes1.SetLRSable(this.txNavig, AlleVia.Common.LRSOption.Disabled);
			this.txNavig.Name = "txNavig";
			this.txNavig.ReadOnly = true;
			this.txNavig.Size = new System.Drawing.Size(154, 15);
			this.txNavig.TabIndex = 2;
			// 
			// btnLevelUp
			// 
			this.btnLevelUp.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnLevelUp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnLevelUp.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueOrb;
			this.btnLevelUp.Enabled = false;
			this.btnLevelUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnLevelUp.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.btnLevelUp.Image = ((System.Drawing.Image)(resources.GetObject("btnLevelUp.Image")));
			this.btnLevelUp.Location = new System.Drawing.Point(204, 3);
			this.langRes1.SetLRSable(this.btnLevelUp, AlleVia.Common.LRSOption.Enabled);
			this.btnLevelUp.Name = "btnLevelUp";
			this.btnLevelUp.Size = new System.Drawing.Size(20, 20);
			this.btnLevelUp.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.btnLevelUp.TabIndex = 0;
			this.btnLevelUp.Tooltip = "#Level Up";
			this.btnLevelUp.ToolTipText = "#Level Up";
			// 
			// cmNorms
			// 
			this.langRes1.SetLRSable(this.cmNorms, AlleVia.Common.LRSOption.Enabled);
			// 
			// imSigns
			// 
			this.imSigns.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imSigns.ImageStream")));
			this.langRes1.SetLRSable(this.imSigns, AlleVia.Common.LRSOption.Enabled);
			this.imSigns.TransparentColor = System.Drawing.Color.Transparent;
			this.imSigns.Images.SetKeyName(0, "");
			this.imSigns.Images.SetKeyName(1, "");
			this.imSigns.Images.SetKeyName(2, "");
			this.imSigns.Images.SetKeyName(3, "");
			// 
			// paVisual
			// 
			this.paVisual.Controls.Add(this.lvLevel);
			this.paVisual.DisabledBackColor = Color.Empty;
			this.paVisual.Dock = System.Windows.Forms.DockStyle.Fill;
			this.paVisual.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.paVisual.Location = new System.Drawing.Point(0, 28);
			this.langRes1.SetLRSable(this.paVisual, AlleVia.Common.LRSOption.Enabled);
			this.paVisual.Name = "paVisual";
			this.paVisual.Padding = new System.Windows.Forms.Padding(0, 4, 0, 0);
			this.paVisual.Size = new System.Drawing.Size(254, 316);
			this.paVisual.TabIndex = 0;
			// 
			// lvLevel
			// 
			this.lvLevel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lvLevel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lvLevel.HideSelection = false;
			this.lvLevel.IconSpace = new System.Drawing.Size(110, 104);
			this.lvLevel.LargeImageList = this.imView;
			this.lvLevel.Location = new System.Drawing.Point(0, 4);
			this.langRes1.SetLRSable(this.lvLevel, AlleVia.Common.LRSOption.Enabled);
			this.lvLevel.MultiSelect = false;
			this.lvLevel.Name = "lvLevel";
			this.lvLevel.Size = new System.Drawing.Size(254, 312);
			this.lvLevel.TabIndex = 0;
			this.lvLevel.UseCompatibleStateImageBehavior = false;
			// 
			// imView
			// 
			this.imView.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit;
			this.imView.ImageSize = new System.Drawing.Size(90, 64);
			this.langRes1.SetLRSable(this.imView, AlleVia.Common.LRSOption.Enabled);
			this.imView.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// tmEmptySel
			// 
			this.langRes1.SetLRSable(this.tmEmptySel, AlleVia.Common.LRSOption.Enabled);
			// 
			// imBackground
			// 
			this.imBackground.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imBackground.ImageStream")));
			this.langRes1.SetLRSable(this.imBackground, AlleVia.Common.LRSOption.Enabled);
			this.imBackground.TransparentColor = System.Drawing.Color.Transparent;
			this.imBackground.Images.SetKeyName(0, "");
			// 
			// dvNorm
			// 
			this.langRes1.SetLRSable(this.dvNorm, AlleVia.Common.LRSOption.Enabled);
			// 
			// ttVN
			// 
			this.langRes1.SetLRSable(this.ttVN, AlleVia.Common.LRSOption.Enabled);
			// 
			// VisNavControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.Controls.Add(this.paVisual);
			this.Controls.Add(this.paNavig);
			this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Enabled);
			this.Name = "VisNavControl";
			this.Size = new System.Drawing.Size(254, 344);
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			this.paNavig.ResumeLayout(false);
			this.paVisual.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dvNorm)).EndInit();
			this.ResumeLayout(false);

		}
		protected override void Dispose(bool disposing) {
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose (disposing);
		}

		protected internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC paNavig;
		protected internal AlleVia.SMAP.Controls.WinWrap.ListView lvLevel;
		protected System.Windows.Forms.ImageList imView;
		protected internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnLevelUp;
		protected internal System.Windows.Forms.ImageList imSigns;
		protected internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnLevelTop;
		protected internal System.Windows.Forms.ImageList imBackground;
		protected internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC paVisual;
		protected internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txNavig;
		/// <summary>
		/// Debounces an empty selection: it is started when the list loses its selection and
		/// stopped as soon as an item is selected, so only a selection that stays empty until the
		/// tick is reported.
		/// </summary>
		private System.Windows.Forms.Timer tmEmptySel;
		#endregion editor's parts
					
		#region basic members

		/// <summary>
		/// LR_CHANGE_NORMS keeps the bare localized norms tooltip so each Rebind can append the
		/// selected norm names to it afresh.
		/// </summary>
		public VisNavControl() : base() {
			InitializeComponent();

			lvLevel.ItemActivate += lvLevel_ItemActivate;
			lvLevel.SelectedIndexChanged += lvLevel_SelectedIndexChanged;
			lvLevel.LostFocus += lvLevel_LostFocus;
			lvLevel.KeyDown += lvLevel_KeyDown;
			lvLevel.KeyUp += lvLevel_KeyUp;
			lvLevel.KeyPress += lvLevel_KeyPress;
			lvLevel.BeforeLabelEdit += OnBeforeLabelEdit;
			lvLevel.AfterLabelEdit += OnAfterLabelEdit;
			btnLevelUp.Click += btnLevelUp_Click;
			btnLevelTop.Click += btnLevelTop_Click;
			tmEmptySel.Tick += tmEmptySel_Tick;

			if (!DesignMode) {
				lvLevel.GotFocus += delegate(object s, EventArgs e) {
					InvokeGotFocus(this, e);
				};

				btnLevelTop.Tooltip = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "vncLevelTopToolTip", "#Level top"];
				btnLevelUp.Tooltip = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "vncLevelUpToolTip", "#Level up"];
				btnNorms.Tooltip = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "vncNormsToolTip", "#Norms"];
				LR_CHANGE_NORMS = btnNorms.Tooltip;
			}
		}
		#endregion basic members

		#region improtant members
		protected System.Data.DataView dvNorm; 
		protected internal System.Windows.Forms.ContextMenu cmNorms;
		
		internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnNorms;
		internal ButtonItem ButtonItem1;
		
		protected System.Windows.Forms.ToolTip ttVN;
		#endregion
	
		#region essential members
		#region implementation
		protected string currVNC = null;
		/// <summary>
		/// Children of currVNC in report sort order; index i matches list item i because Rebind
		/// adds one item per row in this order, which SelectedVisualNode relies on in both
		/// directions.
		/// </summary>
		protected VisNavSet.VisualNodeRow[] currVNCChildNodes;
		
		public event EventHandler SelectedVisualNodeChanged;
		public event EventHandler SelectedIDChanged;
		public event EventHandler SelectedBranchVerChanged;
		
		public void Rebind() { this.Rebind(currVNC); }

		/// <summary>
		/// Returns early when nothing is selected and IDcat is 0 or negative, or when IDcat is
		/// already selected. The selection is cleared first, so an ID with no visual node leaves
		/// nothing selected; exceptions from lookup or selection are swallowed.
		/// </summary>
		protected void Synchronize(int IDcat) {
			if (this.SelectedVisualNode == null && IDcat <= 0) { return; }
			if (this.SelectedID == IDcat) { return; }
			try {
				this.lvLevel.SelectedItems.Clear();
				VisNavSet.VisualNodeRow row = this.GetNodeRowByID(IDcat);
				if (row == null) { return; }
				this.SelectedVisualNode = row;
			} catch (Exception) {}
		}
		protected CatDict GetSourceCD() {
			if (mVNR == null) {
				return null;
			} else {
				return (CatDict)mVNR.DataSource;
			}
		}

		#region properties

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public VisNavSet.VisualNodeRow SelectedVisualNode {
			get { 
				if (lvLevel.SelectedIndices.Count == 0 || lvLevel.SelectedIndices[0]<0) { return null; }
				return currVNCChildNodes[lvLevel.SelectedIndices[0]]; 
			}
			// The root is never shown as an item, so it is ignored. A node from another level
			// rebinds that level first; the item is then found by binary search, which relies on
			// currVNCChildNodes being ordered by VisNavReport.NodeComparer.
			set { 
				if (value == null) { lvLevel.SelectedItems.Clear(); return; }
				if (value == mVNR.RootVisualNode) { return; }
				if (currVNC != value.VisualNodeRowParent.VNC) { this.Rebind(value.VisualNodeRowParent.VNC);}
				ListViewItem item = lvLevel.Items[Array.BinarySearch(currVNCChildNodes, value, VisNavReport.NodeComparer)];
				item.Focused = true;
				item.Selected = true;		
				lvLevel.EnsureVisible(item.Index, false);
			}
		}
		protected CatSynchro mCatSynchro;
		[DefaultValue(null)]
		public  CatSynchro CatSynchro {
			get { return mCatSynchro; }
			// Unsubscribing from the previous synchronizer before subscribing to the new one keeps
			// each notification arriving once.
			set { 
				if (this.mCatSynchro != null) { 
					this.mCatSynchro.Synchronize -= new CatSynchro.SynchroEventHandler(mCatSynchro_Synchronize);}
				this.mCatSynchro = value; 
				if (this.mCatSynchro != null) { 
					this.mCatSynchro.Synchronize += new CatSynchro.SynchroEventHandler(mCatSynchro_Synchronize);} 
			}
		}

        //{{ implements I_CategoryViewer
        [Browsable(false)]
		public BranchVer SelectedBranchVer
		{
			get
			{
				// Empty when no report is set or SelectedID is not a key of the category
				// dictionary, as with 0 for no selection.
				CatDict cd = this.GetSourceCD() ;
				if (cd == null || !cd.Contains(this.SelectedID)) { return BranchVer.Empty;}
				I_Category cat = cd[this.SelectedID];
				return new BranchVer(cat.Branch, cat.GUIDVer.Version, cat.GUIDVer.GUID);
			}
		}
		public bool ContainsID_NEW(int ID)
		{
			if (ID <= 0) { return true; } //allways contains 0 or negative values (-1 for orphans and -2 not for order)
			return this.GetNodeRowByID(ID) != null ; 
		}
        bool I_ReportViewer.ContainsID(int ID)
        {
            return this.ContainsID_NEW(ID);
        }

        protected VisNavReport mVNR;
		[DefaultValue(null)]
		public AlleVia.SMAP.Base.I_Report_NEW DataSource
		{
			get { return mVNR; }
			// Only a VisNavReport is accepted; any other non-null value throws before the old
			// subscriptions are touched. Setting the source does not rebind; the list refreshes
			// when the report raises EndLoadData.
			set { 
				if (value != null && !this.IsDataSourceSupported(value)) { 
					throw new WrongDataSourceException() ; }
				if (mVNR != null) { 
					mVNR.BeginLoadData -= new EventHandler(mVNR_BeginLoadData);
					mVNR.EndLoadData -= new EventHandler(mVNR_EndLoadData);}				
				mVNR = (VisNavReport)value ; 
				if (mVNR != null) { 
					mVNR.BeginLoadData += new EventHandler(mVNR_BeginLoadData);
					mVNR.EndLoadData += new EventHandler(mVNR_EndLoadData);}}
		}

		public bool IsDataSourceSupported(object value) 
		{
			return typeof(VisNavReport).IsInstanceOfType(value) ; 
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public int SelectedID 
		{ 
			// A positive ID_cat is returned as is. For -2 the first sorted child's ID is used,
			// e.g. children sorting as 15, 9 yield 15. Everything else, including -1 and a -2 node
			// without children, yields 0.
			get { 
				if (this.SelectedVisualNode == null) { return 0; }
				if (this.SelectedVisualNode.ID_cat > 0) { return this.SelectedVisualNode.ID_cat; }
				if (this.SelectedVisualNode.ID_cat == -2) {
					VisNavSet.VisualNodeRow[] rows = mVNR.GetSortedChildNodes(this.SelectedVisualNode);
					if (rows.Length > 0) { return rows[0].ID_cat; }
				}
				return 0; 
			}
			set { this.Synchronize(value) ; }
		}

		public int[] SelectedIDs
		{
			get { return this.SelectedID > 0 ? new int[] {this.SelectedID} : new int[0];}
		}

		/// <summary>
		/// Suppresses change events while applying a selection from the synchronizer, so it is not
		/// echoed back through NotifyChange. Last-selected values are still recorded, and a cleared
		/// selection snapshots these flags into tickFlags, so its delayed tick stays silent too.
		/// </summary>
		public void Synchronize(CatSynchro.SynchroEventArgs e)
		{
			flags.suspendEvents = true;

			this.Synchronize(e.CatID);
			
			flags.suspendEvents = false;
		}

		#endregion
		#endregion

		#endregion

		#region permanent member instance (future source)
		#region defini noveho dataview menu
		/// <summary>
		/// Maps each norm ButtonItem built by Rebind to its NormRow for miNorm_Click; cleared on
		/// every Rebind.
		/// </summary>
		protected System.Collections.Hashtable htNormRowByMenuItem = new System.Collections.Hashtable();
		#endregion

		#region level menu
		protected System.Windows.Forms.ContextMenu mLevelContextMenu;
		[DefaultValue(null)]
		public System.Windows.Forms.ContextMenu LevelContextMenu {
			get { return mLevelContextMenu; }
			// Reapplies the menu at once so it takes effect for the current selection.
			set { mLevelContextMenu = value; this.SetLevelMenu(); }
		}
		#endregion



		/// <summary>
		/// Everything is cleared first, so without a report the control is left empty with no
		/// current level. When FindByVNCVersion finds no row for parentVNC, the root is used. The
		/// level buttons are enabled only below the root.
		/// </summary>
		protected virtual void Rebind(string parentVNC)
        {
            this.lvLevel.Clear();
            this.imView.Images.Clear();
            this.htNormRowByMenuItem.Clear();
            this.cmNorms.MenuItems.Clear();
            
            this.currVNC = null;
            this.currVNCChildNodes = new VisNavSet.VisualNodeRow[0];
            this.dvNorm.Table = null;

            if (mVNR == null) { return; }

            //получение текущей категории
            VisNavSet.VisualNodeRow parentRow = mVNR.DataSet.VisualNode.FindByVNCVersion(parentVNC, -1);
            if (parentRow == null) { parentRow = mVNR.RootVisualNode;}
            this.currVNC = parentRow.VNC;
            this.currVNCChildNodes = mVNR.GetSortedChildNodes(parentRow);
            //обновление панели навигации
            this.txNavig.Text = this.GetNodePath(parentRow, @"\");
            this.ttVN.SetToolTip(this.txNavig, this.txNavig.Text);
            this.btnLevelUp.Enabled = parentRow != mVNR.RootVisualNode ;
            this.btnLevelTop.Enabled = parentRow != mVNR.RootVisualNode;

            foreach (VisNavSet.VisualNodeRow rowNode in this.currVNCChildNodes) {
                this.AddVisualNode(rowNode);
            }

            //установка нормовых значений на данном уровне
            this.dvNorm.BeginInit();
            this.dvNorm.Table = mVNR.DataSet.Norm;
            this.dvNorm.RowFilter = mVNR.DataSet.Norm.IsValidColumn.ColumnName;
            this.dvNorm.Sort = mVNR.DataSet.Norm.NameColumn.ColumnName;
            this.dvNorm.EndInit();

            ArrayList selectedNorms = new ArrayList();
            this.btnNorms.SubItems.Clear();

            foreach (System.Data.DataRowView drv in this.dvNorm) {
                VisNavSet.NormRow normRow = (VisNavSet.NormRow)drv.Row;
                ButtonItem item = new ButtonItem();
                item.AutoCheckOnClick = true;
                item.Text = normRow.Name;
                item.Checked = normRow.IsSelected;
                item.Click += new EventHandler(miNorm_Click);
                this.htNormRowByMenuItem.Add(item, normRow);
                this.btnNorms.SubItems.Add(item);
                if (normRow.IsSelected) { selectedNorms.Add(normRow.Name); }
            }
            // The norms label is followed by the selected names on a new line, e.g. two selected
            // norms A and B add the line A, B.
            this.btnNorms.Tooltip = this.LR_CHANGE_NORMS + "\r\n" + Strings.Join((string[])selectedNorms.ToArray(typeof(string)), ", ");

            // The list was rebuilt, so the selection is re-evaluated against the last recorded
            // node, BranchVer and ID.
            this.OnSelectedNodeChanged(new EventArgs());
        }
		protected string LR_CHANGE_NORMS;
		
	
		
		/// <summary>
		/// The image is added before the item so Images.Count-1 indexes this node's tile.
		/// </summary>
		protected virtual void AddVisualNode(VisNavSet.VisualNodeRow rowNode) 
		{
			this.imView.Images.Add(this.GetNodeImage(rowNode));
			this.lvLevel.Items.Add(this.GetNodeText(rowNode), this.imView.Images.Count-1);
		}


		/// <summary>
		/// suspendSelection stops OnSelectedNodeChanged after the menu and icon-selection update
		/// without recording values; suspendEvents lets it record values but raise no events.
		/// </summary>
		private struct StateFlags
		{
			public bool suspendSelection ;
			public bool suspendEvents ;
		}
		private StateFlags flags;

		/// <summary>
		/// Nodes with a positive ID do nothing; others are opened by rebinding to their VNC. For -2
		/// the first child is selected at once, with selection handling suspended so neither the
		/// rebind nor that selection reports a change yet.
		/// </summary>
		protected virtual void OnNodeActivated(EventArgs e) {
			if (this.SelectedVisualNode == null || this.SelectedVisualNode.ID_cat > 0) { return ; }
			bool skippingNode = this.SelectedVisualNode.ID_cat == -2;
			flags.suspendSelection = skippingNode; //supensing selection events for future selection
			this.Rebind(this.SelectedVisualNode.VNC);
			if (skippingNode) { this.lvLevel.Items[0].Selected = true; }
			flags.suspendSelection = false;
		 }
		/// <summary>
		/// Last reported values. lastSelectedID starts at -1, so the first run with nothing
		/// selected raises SelectedIDChanged (-1 to 0) but neither of the other two events.
		/// </summary>
		protected VisNavSet.VisualNodeRow lastSelectedNode = null;
		protected BranchVer lastSelectedBranchVer = BranchVer.Empty;
		protected int lastSelectedID = -1;
		/// <summary>
		/// A BranchVer change is pushed to the synchronizer before SelectedBranchVerChanged is
		/// raised. Focus returns to the list afterwards if it had it before the handlers ran.
		/// </summary>
		protected virtual void OnSelectedNodeChanged(EventArgs e) {
			SetLevelMenu();
			lvLevel.HideIconSelection = this.SelectedID <= 0;
			if (flags.suspendSelection) { return ; }
			bool restoreFocusState = lvLevel.Focused;
			if (!flags.suspendEvents) {
				if (lastSelectedNode != this.SelectedVisualNode) {if (SelectedVisualNodeChanged != null) { SelectedVisualNodeChanged(this,e);}}
				if (!lastSelectedBranchVer.Equals(this.SelectedBranchVer)) {
					if (this.mCatSynchro != null) { this.mCatSynchro.NotifyChange(this);}
					if (this.SelectedBranchVerChanged != null) { SelectedBranchVerChanged(this,e);}
				}
				if (this.lastSelectedID != this.SelectedID) {if (SelectedIDChanged != null) { SelectedIDChanged(this, e);}}

			}
			this.lastSelectedNode = this.SelectedVisualNode;
			this.lastSelectedBranchVer = this.SelectedBranchVer;
			this.lastSelectedID = this.SelectedID;
			if (restoreFocusState) { lvLevel.Focus();}
		}
		/// <summary>
		/// The level menu is offered only while SelectedID is positive, which includes a -2 node
		/// whose first child has a positive ID.
		/// </summary>
		protected virtual void SetLevelMenu() {
			if (SelectedID > 0) { 
				lvLevel.ContextMenu = mLevelContextMenu;
			} else {
				lvLevel.ContextMenu = null;
			}
		}
		/// <summary>
		/// Draws a tile of imView's size: background image for -1, otherwise a window fill; then
		/// the node's bitmap scaled to fit, or a frame (not for -1) and the centred VNC. -2 nodes
		/// get the first sign image top-right and no version label; nodes with a virtual parent get
		/// their version text right-aligned at the top.
		/// </summary>
		protected virtual System.Drawing.Image GetNodeImage(VisNavSet.VisualNodeRow rowNode) {
			if (rowNode == null) {return null;}
			Size imageSize = imView.ImageSize;
			Size signSize = imSigns.ImageSize;
			Bitmap nativeBitmap = VisNavReport.GetNodeBitmap(rowNode);
			Bitmap bmOut = new Bitmap(imageSize.Width, imageSize.Height);
			Graphics gfx = System.Drawing.Graphics.FromImage(bmOut);
			Brush drawBrush = new SolidBrush(lvLevel.ForeColor) ; //barva popisu
			if (rowNode.ID_cat == -1) {
				gfx.DrawImage(imBackground.Images[0],0,0, imBackground.ImageSize.Width, imBackground.ImageSize.Height);
			} else {
				gfx.FillRectangle(SystemBrushes.Window, gfx.ClipBounds);
			}
			if (nativeBitmap == null) {
				//frame
				if (rowNode.ID_cat != -1) {gfx.DrawRectangle(new Pen(lvLevel.ForeColor),0,0,imageSize.Width-1, imageSize.Height-1);}
				Font drawFont = new Font(lvLevel.Font.FontFamily, 10, FontStyle.Bold);//barva font, 10 je imaginární velikost písma
				SizeF stringSize = gfx.MeasureString(rowNode.VNC, drawFont); //vypocet velikosti kodu v konkr. rozliseni 
				// Centring example: on a 90x64 tile a 30x16 string is drawn at (30, 24).
				gfx.DrawString(rowNode.VNC, drawFont, drawBrush, (imageSize.Width-stringSize.Width)/2, (imageSize.Height-stringSize.Height)/2);	//vykreslit text
			} else {
				gfx.DrawImage(nativeBitmap, 0,0, imageSize.Width, imageSize.Height);
			}
			if (rowNode.ID_cat == -2) { 
				gfx.DrawImage(imSigns.Images[0],imageSize.Width-signSize.Width,0,signSize.Width,signSize.Height); 
				return bmOut;
			}
			if (mVNR.HasVirtualParentNode(rowNode)){
				string label = CatVerAlias.GetVersionNodeText(DBCat.GetCatGUID_byID(rowNode.ID_cat),rowNode.Version,true);
				Size stringSize = Size.Ceiling(gfx.MeasureString(label, this.lvLevel.Font));
				gfx.DrawString(label, this.lvLevel.Font, drawBrush, imageSize.Width-stringSize.Width,0);
			}
			return bmOut;
		}
		protected virtual string GetNodeText(VisNavSet.VisualNodeRow rowNode) {
			if (rowNode == null ) { return ""; }
			if (rowNode.IsLangDescNull()) { return rowNode.VNC; }
			return rowNode.LangDesc;
		}
		/// <summary>
		/// Walks parents up to the root, prepending each label, so the root is left out: root, A, B
		/// gives A\B and the root alone gives an empty string.
		/// </summary>
		protected string GetNodePath(VisNavSet.VisualNodeRow rowNode, string textSep = @"\") {
			if (rowNode == null) { return "";}
			System.Collections.ArrayList labels = new System.Collections.ArrayList();
			while (rowNode != mVNR.RootVisualNode) {
				labels.Insert(0, this.GetNodeText(rowNode));
				rowNode = rowNode.VisualNodeRowParent ;
			} 
			return Strings.Join(labels.ToArray(), textSep);
		}
		/// <summary>
		/// Resolves a category ID through its Navigation code and version; null without a report or
		/// for an unknown ID.
		/// </summary>
		protected VisNavSet.VisualNodeRow GetNodeRowByID(int catID) {
			CatDict cd = this.GetSourceCD() ;
			if (cd == null || !cd.Contains(catID)) { return null; }
			I_Category cat = cd[catID];
			return mVNR.DataSet.VisualNode.FindByVNCVersion(cat.Navigation, cat.GUIDVer.Version.ToInteger());
		}
		#endregion
				
		#region events
		#region events handling
		/// <summary>
		/// Runs the delayed empty-selection notification with the flags captured when the selection
		/// emptied, then restores the current flags.
		/// </summary>
		void tmEmptySel_Tick(object sender, System.EventArgs e) {
			tmEmptySel.Stop();
			StateFlags currentFlags = flags;
			flags = tickFlags;
			OnSelectedNodeChanged(e);
			flags = currentFlags;
		}
		private void lvLevel_ItemActivate(object sender, System.EventArgs e) {
			this.OnNodeActivated(e);			
		}

		private StateFlags tickFlags;
		/// <summary>
		/// A non-empty selection is reported at once and disables a pending tick; an empty one
		/// snapshots the flags and starts the timer.
		/// </summary>
		private void lvLevel_SelectedIndexChanged(object sender, System.EventArgs e) {
			bool isSelectionEmpty = this.SelectedVisualNode == null;
			if (isSelectionEmpty) {
				this.tickFlags = flags;
			} else {
				this.OnSelectedNodeChanged(e);
			}
			this.tmEmptySel.Enabled = isSelectionEmpty;
		}
	
		/// <summary>
		/// Clears any suspension left by Ctrl or node activation and reports the selection made
		/// meanwhile.
		/// </summary>
		private void lvLevel_LostFocus(object sender, System.EventArgs e) {
			this.flags.suspendSelection = false;
			this.OnSelectedNodeChanged(e);
		}

		/// <summary>
		/// While Ctrl is held, selection changes are not reported; releasing it compares against
		/// the values recorded before it was pressed.
		/// </summary>
		private void lvLevel_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {
			if (e.KeyCode == System.Windows.Forms.Keys.ControlKey) {
				this.flags.suspendSelection = true;
			}
		}

		private void lvLevel_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e) {
			if (e.KeyCode == System.Windows.Forms.Keys.ControlKey) {
				this.flags.suspendSelection = false;
				this.OnSelectedNodeChanged(e);
			}
		} 
		/// <summary>
		/// Backspace goes up one level like the level-up button; Rebind falls back to the root if
		/// the parent code has no row.
		/// </summary>
		private void lvLevel_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e) {
			if (e.KeyChar == Convert.ToChar(System.Windows.Forms.Keys.Back)) {
				this.Rebind(VisNavHelper.GetNodeParent(this.currVNC));
			}
		}

		private void btnLevelUp_Click(object sender, System.EventArgs e) {
			this.Rebind(VisNavHelper.GetNodeParent(this.currVNC));
		}

		private void btnLevelTop_Click(object sender, System.EventArgs e) {
			this.Rebind(mVNR.RootVisualNode.VNC);
		}

		/// <summary>
		/// AutoCheckOnClick already flipped the check mark; here IsSelected is flipped and the
		/// report reloaded, and its EndLoadData then rebinds this control.
		/// </summary>
		private void miNorm_Click(object sender, EventArgs e) {
			VisNavSet.NormRow normRow = (VisNavSet.NormRow)this.htNormRowByMenuItem[sender];
			normRow.IsSelected = !normRow.IsSelected;
			mVNR.Rebind();
		}

		/// <summary>
		/// Ignores notifications this control raised itself through NotifyChange.
		/// </summary>
		private void mCatSynchro_Synchronize(object sender, CatSynchro.SynchroEventArgs e) {
			if (sender == this) { return; }
			this.Synchronize(e);
		}

		private void mVNR_BeginLoadData(object sender, System.EventArgs e)
		{
			this.OnBeginLoadData();
		}

		private void mVNR_EndLoadData(object sender, System.EventArgs e)
		{
			this.OnEndLoadData();
		}		
		#endregion events handling
		/// <summary>
		/// Empty hooks for subclasses, wired to the list view's label-edit events in the
		/// constructor.
		/// </summary>
		protected virtual void OnBeforeLabelEdit(object sender, LabelEditEventArgs e) { }
		protected virtual void OnAfterLabelEdit(object sender, LabelEditEventArgs e) {}

		protected virtual void OnBeginLoadData() {}
		/// <summary>
		/// Rebinds the current level after the report reloads, falling back to the root if currVNC
		/// has no row.
		/// </summary>
		protected virtual void OnEndLoadData() {
			this.Rebind();
		}
		#endregion events

		public override bool Focused {
			get { return this.lvLevel.Focused; }
		}
		private bool ignoreFocus;
	}
}
