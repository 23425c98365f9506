namespace AlleVia.SMAP.PartFinderLib
{
    partial class PFCore
    {
        private System.ComponentModel.IContainer components;
        internal AlleVia.SMAP.Controls.SplitContainer spcPF;
        internal AlleVia.SMAP.Controls.Visibility.GroupBox gbPart;
        internal AlleVia.SMAP.Controls.Visibility.GroupBox gbFinder;
        internal AlleVia.SMAP.Controls.SplitContainer spcPart;
        internal DocumentCatProps dcpPart;
        internal PreviewTab ptPart;
        internal AlleVia.SMAP.Document.PropertyStorage psColumnStorage;
        internal AlleVia.SMAP.Controls.DocumentListView dlvBookmarks;
        internal AlleVia.SMAP.Document.PropertyStorage psRowStorage;
        internal AlleVia.SMAP.Controls.SplitContainer spcStd;
        internal AlleVia.SMAP.Controls.SwitchContainer swcStdPartRes;
        internal AlleVia.SMAP.Controls.Visibility.ContainerControl ccStdQueryRes;
        internal AlleVia.SMAP.Controls.DocumentListView dlvStdRes;
        internal PagerButtons pbStdQueryBtns;
        internal AlleVia.SMAP.Controls.Visibility.ContainerControl ccStdCatQuery;
        internal AlleVia.SMAP.Controls.SwitchContainer swcStdCatQuery;
        internal AlleVia.SMAP.Controls.VisNavControl vnStdCats;
        internal AlleVia.SMAP.Controls.CategoryListView clvStdCats;
        internal AlleVia.SMAP.Controls.Visibility.CatViewer cvStdCats;
        internal AlleVia.SMAP.Controls.Visibility.CatBookmarks cvStdCatBms;
        internal AlleVia.SMAP.Controls.SwitchContainer swcStdQueryCatBuilder;
        internal QueryBuilder qbStdQueryBuilder;
        internal AlleVia.SMAP.Controls.Visibility.CatViewer cvStdQueryCat;
        internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnStdQeuryCatSubmit;
        internal AlleVia.SMAP.Controls.SwitchButtons swbStdCatQuery;
        internal AlleVia.SMAP.Controls.Visibility.ContainerControl ccStdPartVPM;
        internal AlleVia.SMAP.Controls.SwitchContainer swcStdPartVPM;
        private NewVPM vpmStdParts;
        internal AlleVia.SMAP.Controls.DocumentListView dlvStdParts;
        internal StdButtons sbStdPartVPMBtns;
        internal AlleVia.SMAP.Controls.Visibility.TabControl tcFinder;
        internal DevComponents.DotNetBar.SuperTabControlPanel tppStd;
        internal DevComponents.DotNetBar.SuperTabItem tpStd;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdCatAddBookmark;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdCatRemoveBookmark;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdRefreshDB;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdToolPartEd;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdWinChangePropsVis;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdWinChangePreviewVis;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdWinSwitchPreview;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdRefreshCAD;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdCatExpandAll;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdCatCollapseAll;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdDocQuickView;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdWinChangeLayout;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdToolOptions;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdDocExport;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdDocExportText;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdDocExportHTML;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdDocPropsToViewCol;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdDocPropsToViewRow;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdManageDB;
        internal AlleVia.Common.UserInterfaces.Controls.ContextMenuContainerC cmcMenu;
        internal DevComponents.DotNetBar.ButtonItem mnuCategory;
        internal DevComponents.DotNetBar.ButtonItem mitAddBookmark;
        internal DevComponents.DotNetBar.ButtonItem mitRemoveBookmark;
        internal DevComponents.DotNetBar.ButtonItem mitExpandAll;
        internal DevComponents.DotNetBar.ButtonItem mitCollapseAll;
        internal DevComponents.DotNetBar.ButtonItem mnuDocument;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdDocShowInCatView;
        internal DevComponents.DotNetBar.ButtonItem mitShowInCat;
        internal DevComponents.DotNetBar.ButtonItem mitPropsToDisplay;
        internal DevComponents.DotNetBar.ButtonItem mitQuickView;
        internal DevComponents.DotNetBar.ButtonItem mitExport;
        internal DevComponents.DotNetBar.ButtonItem mitExportHTML;
        internal DevComponents.DotNetBar.ButtonItem mitExportText;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdDocAddBookmark;
        internal AlleVia.Common.UserInterfaces.Controls.CommandC cmdDocRemoveBookmark;
        private DevComponents.DotNetBar.ButtonItem mitDocAddBookmark;
        private DevComponents.DotNetBar.ButtonItem mitDocRemoveBookmark;

        /// <summary>
        /// The finder (tabs with the category views, the query and the parts) beside the selected part
        /// (preview above its properties), the commands and their context menus, and the data
        /// components behind the views.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.hpPF = new System.Windows.Forms.HelpProvider();
            this.cStdCat = new AlleVia.SMAP.Document.Category();
            this.cMultiCat = new AlleVia.SMAP.Document.MultiCategory();
            this.cdStdCats = new AlleVia.SMAP.Document.CatDict();
            this.cdrStdCats = new AlleVia.SMAP.Document.CatDictReport();
            this.csStdCatSync = new AlleVia.SMAP.Controls.CatSynchro(this.components);
            this.vnrStdCats = new AlleVia.SMAP.Document.VisNavReport();
            this.psColumnStorage = new AlleVia.SMAP.Document.PropertyStorage();
            this.psRowStorage = new AlleVia.SMAP.Document.PropertyStorage();
            this.dgrStdCat = new AlleVia.SMAP.Document.DocGroupReport(this.components);
            this.pgStdQueryRes = new AlleVia.SMAP.Document.Pager();
            this.dgrStdQueryRes = new AlleVia.SMAP.Document.DocGroupReport(this.components);
            this.baDocBmk = new AlleVia.SMAP.Document.BookmarkArray();
            this.dgrDocBmk = new AlleVia.SMAP.Document.DocGroupReport(this.components);
            this.spcPF = new AlleVia.SMAP.Controls.SplitContainer();
            this.gbPart = new AlleVia.SMAP.Controls.Visibility.GroupBox();
            this.spcPart = new AlleVia.SMAP.Controls.SplitContainer();
            this.dcpPart = new DocumentCatProps();
            this.ptPart = new PreviewTab();
            this.gbFinder = new AlleVia.SMAP.Controls.Visibility.GroupBox();
            this.tcFinder = new AlleVia.SMAP.Controls.Visibility.TabControl();
            this.tppStd = new DevComponents.DotNetBar.SuperTabControlPanel();
            this.tpStd = new DevComponents.DotNetBar.SuperTabItem();
            this.spcStd = new AlleVia.SMAP.Controls.SplitContainer();
            this.swcStdPartRes = new AlleVia.SMAP.Controls.SwitchContainer();
            this.ccStdPartVPM = new AlleVia.SMAP.Controls.Visibility.ContainerControl();
            this.sbStdPartVPMBtns = new StdButtons();
            this.swcStdPartVPM = new AlleVia.SMAP.Controls.SwitchContainer();
            this.vpmStdParts = new NewVPM();
            this.dlvStdParts = new AlleVia.SMAP.Controls.DocumentListView();
            this.ccStdQueryRes = new AlleVia.SMAP.Controls.Visibility.ContainerControl();
            this.pbStdQueryBtns = new PagerButtons();
            this.dlvStdRes = new AlleVia.SMAP.Controls.DocumentListView();
            this.ccStdCatQuery = new AlleVia.SMAP.Controls.Visibility.ContainerControl();
            this.swbStdCatQuery = new AlleVia.SMAP.Controls.SwitchButtons();
            this.swcStdCatQuery = new AlleVia.SMAP.Controls.SwitchContainer();
            this.vnStdCats = new AlleVia.SMAP.Controls.VisNavControl();
            this.cvStdCats = new AlleVia.SMAP.Controls.Visibility.CatViewer();
            this.clvStdCats = new AlleVia.SMAP.Controls.CategoryListView();
            this.cvStdCatBms = new AlleVia.SMAP.Controls.Visibility.CatBookmarks();
            this.dlvBookmarks = new AlleVia.SMAP.Controls.DocumentListView();
            this.swcStdQueryCatBuilder = new AlleVia.SMAP.Controls.SwitchContainer();
            this.cvStdQueryCat = new AlleVia.SMAP.Controls.Visibility.CatViewer();
            this.btnStdQeuryCatSubmit = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.qbStdQueryBuilder = new QueryBuilder();
            this.cmdCatAddBookmark = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdCatRemoveBookmark = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdCatExpandAll = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdCatCollapseAll = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdDocShowInCatView = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdDocQuickView = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdDocExport = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdDocExportHTML = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdDocExportText = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdDocPropsToViewCol = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdDocPropsToViewRow = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdDocAddBookmark = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdDocRemoveBookmark = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdRefreshDB = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdRefreshCAD = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdToolPartEd = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdToolOptions = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdManageDB = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdWinChangePropsVis = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdWinChangePreviewVis = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdWinSwitchPreview = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmdWinChangeLayout = new AlleVia.Common.UserInterfaces.Controls.CommandC(this.components);
            this.cmcMenu = new AlleVia.Common.UserInterfaces.Controls.ContextMenuContainerC();
            this.mnuCategory = new DevComponents.DotNetBar.ButtonItem();
            this.mitAddBookmark = new DevComponents.DotNetBar.ButtonItem();
            this.mitRemoveBookmark = new DevComponents.DotNetBar.ButtonItem();
            this.mitExpandAll = new DevComponents.DotNetBar.ButtonItem();
            this.mitCollapseAll = new DevComponents.DotNetBar.ButtonItem();
            this.mnuDocument = new DevComponents.DotNetBar.ButtonItem();
            this.mitShowInCat = new DevComponents.DotNetBar.ButtonItem();
            this.mitQuickView = new DevComponents.DotNetBar.ButtonItem();
            this.mitPropsToDisplay = new DevComponents.DotNetBar.ButtonItem();
            this.mitExport = new DevComponents.DotNetBar.ButtonItem();
            this.mitExportHTML = new DevComponents.DotNetBar.ButtonItem();
            this.mitExportText = new DevComponents.DotNetBar.ButtonItem();
            this.mitDocAddBookmark = new DevComponents.DotNetBar.ButtonItem();
            this.mitDocRemoveBookmark = new DevComponents.DotNetBar.ButtonItem();
            this.cdrStdCats.BeginInit();
            this.vnrStdCats.BeginInit();
            this.dgrStdCat.BeginInit();
            this.dgrStdQueryRes.BeginInit();
            this.dgrDocBmk.BeginInit();
            this.qbStdQueryBuilder.qrReport.BeginInit();
            this.spcPF.BeginInit();
            this.spcPart.BeginInit();
            this.spcStd.BeginInit();
            this.swcStdPartRes.BeginInit();
            this.swcStdPartVPM.BeginInit();
            this.swcStdCatQuery.BeginInit();
            this.swcStdQueryCatBuilder.BeginInit();
            this.pbStdQueryBtns.BeginInit();
            this.tppStd.SuspendLayout();
            this.SuspendLayout();
            // 
            // data: the categories and their views, the parts of the chosen categories, the query
            // results page by page and the document bookmarks; the property storages give the
            // properties shown in the lists (columns) and in the details (rows)
            // 
            this.psRowStorage.SourceFileName = AlleVia.SMAP.Document.PropertyStorage.SOURCE_PROPERTIES;
            this.psRowStorage.UseSetting = AlleVia.SMAP.Document.PropertyStorage.UseSettingEnum.Rows;
            this.cdrStdCats.DataSource = this.cdStdCats;
            this.vnrStdCats.DataSource = this.cdStdCats;
            this.dgrStdCat.PropertyStorage = this.psColumnStorage;
            this.dgrStdCat.DataSource = this.cMultiCat;
            this.dgrStdQueryRes.PropertyStorage = this.psColumnStorage;
            this.dgrStdQueryRes.DataSource = this.pgStdQueryRes;
            this.dgrDocBmk.PropertyStorage = this.psColumnStorage;
            this.dgrDocBmk.DataSource = this.baDocBmk;
            // 
            // category views, all kept on the same category by csStdCatSync
            // 
            this.vnStdCats.Dock = System.Windows.Forms.DockStyle.Fill;
            this.vnStdCats.Name = "vnStdCats";
            this.vnStdCats.CatSynchro = this.csStdCatSync;
            ((AlleVia.SMAP.Controls.I_ReportViewer)this.vnStdCats).DataSource = this.vnrStdCats;
            this.cvStdCats.Dock = System.Windows.Forms.DockStyle.Fill;
            this.cvStdCats.Name = "cvStdCats";
            this.cvStdCats.HideSelection = false;
            this.cvStdCats.CatSynchro = this.csStdCatSync;
            ((AlleVia.SMAP.Controls.I_ReportViewer)this.cvStdCats).DataSource = this.cdrStdCats;
            this.clvStdCats.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clvStdCats.Name = "clvStdCats";
            this.clvStdCats.CatSynchro = this.csStdCatSync;
            ((AlleVia.SMAP.Controls.I_ReportViewer)this.clvStdCats).DataSource = this.cdrStdCats;
            this.cvStdCatBms.Dock = System.Windows.Forms.DockStyle.Fill;
            this.cvStdCatBms.Name = "cvStdCatBms";
            this.cvStdCatBms.BookmarkFile = "category.bmk";
            this.cvStdCatBms.CatSynchro = this.csStdCatSync;
            ((AlleVia.SMAP.Controls.I_ReportViewer)this.cvStdCatBms).DataSource = this.cdrStdCats;
            this.dlvBookmarks.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dlvBookmarks.Name = "dlvBookmarks";
            ((AlleVia.SMAP.Controls.I_ReportViewer)this.dlvBookmarks).DataSource = this.dgrDocBmk;
            // 
            // query: check categories, submit, then give property values
            // 
            this.btnStdQeuryCatSubmit.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnStdQeuryCatSubmit.Enabled = false;
            this.btnStdQeuryCatSubmit.Name = "btnStdQeuryCatSubmit";
            this.btnStdQeuryCatSubmit.Text = "Submit";
            this.cvStdQueryCat.CheckBoxes = true;
            this.cvStdQueryCat.Controls.Add(this.btnStdQeuryCatSubmit);
            this.cvStdQueryCat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.cvStdQueryCat.Name = "cvStdQueryCat";
            ((AlleVia.SMAP.Controls.I_ReportViewer)this.cvStdQueryCat).DataSource = this.cdrStdCats;
            this.qbStdQueryBuilder.Dock = System.Windows.Forms.DockStyle.Fill;
            this.qbStdQueryBuilder.Name = "qbStdQueryBuilder";
            this.qbStdQueryBuilder.qrReport.DataSource = this.cvStdQueryCat.CheckedCatIDs;
            this.swcStdQueryCatBuilder.Controls.Add(this.cvStdQueryCat);
            this.swcStdQueryCatBuilder.Controls.Add(this.qbStdQueryBuilder);
            this.swcStdQueryCatBuilder.Dock = System.Windows.Forms.DockStyle.Fill;
            this.swcStdQueryCatBuilder.Name = "swcStdQueryCatBuilder";
            this.swcStdQueryCatBuilder.SelectedControl = this.cvStdQueryCat;
            // 
            // swcStdCatQuery: the left side, switched by the buttons of swbStdCatQuery
            // 
            this.swcStdCatQuery.Controls.Add(this.vnStdCats);
            this.swcStdCatQuery.Controls.Add(this.cvStdCats);
            this.swcStdCatQuery.Controls.Add(this.clvStdCats);
            this.swcStdCatQuery.Controls.Add(this.cvStdCatBms);
            this.swcStdCatQuery.Controls.Add(this.dlvBookmarks);
            this.swcStdCatQuery.Controls.Add(this.swcStdQueryCatBuilder);
            this.swcStdCatQuery.Dock = System.Windows.Forms.DockStyle.Fill;
            this.swcStdCatQuery.Name = "swcStdCatQuery";
            this.swcStdCatQuery.SelectedControl = this.cvStdCats;
            this.swbStdCatQuery.Dock = System.Windows.Forms.DockStyle.Top;
            this.swbStdCatQuery.Name = "swbStdCatQuery";
            this.ccStdCatQuery.Controls.Add(this.swcStdCatQuery);
            this.ccStdCatQuery.Controls.Add(this.swbStdCatQuery);
            this.ccStdCatQuery.Dock = System.Windows.Forms.DockStyle.Left;
            this.ccStdCatQuery.MinSize = new System.Drawing.Size(200, 25);
            this.ccStdCatQuery.Name = "ccStdCatQuery";
            this.ccStdCatQuery.Width = 230;
            // 
            // the parts of the category: characteristics (vpmStdParts) or list (dlvStdParts)
            // 
            this.vpmStdParts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.vpmStdParts.Name = "vpmStdParts";
            this.dlvStdParts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dlvStdParts.Name = "dlvStdParts";
            this.dlvStdParts.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            ((AlleVia.SMAP.Controls.I_ReportViewer)this.dlvStdParts).DataSource = this.dgrStdCat;
            this.swcStdPartVPM.Controls.Add(this.vpmStdParts);
            this.swcStdPartVPM.Controls.Add(this.dlvStdParts);
            this.swcStdPartVPM.Dock = System.Windows.Forms.DockStyle.Fill;
            this.swcStdPartVPM.Name = "swcStdPartVPM";
            this.sbStdPartVPMBtns.Dock = System.Windows.Forms.DockStyle.Top;
            this.sbStdPartVPMBtns.Name = "sbStdPartVPMBtns";
            this.sbStdPartVPMBtns.VPMControl = this.vpmStdParts;
            this.sbStdPartVPMBtns.PartListControl = this.dlvStdParts;
            this.ccStdPartVPM.Controls.Add(this.swcStdPartVPM);
            this.ccStdPartVPM.Controls.Add(this.sbStdPartVPMBtns);
            this.ccStdPartVPM.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ccStdPartVPM.Name = "ccStdPartVPM";
            // 
            // the query results, page by page
            // 
            this.dlvStdRes.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dlvStdRes.Name = "dlvStdRes";
            this.dlvStdRes.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row;
            ((AlleVia.SMAP.Controls.I_ReportViewer)this.dlvStdRes).DataSource = this.dgrStdQueryRes;
            this.pbStdQueryBtns.Dock = System.Windows.Forms.DockStyle.Top;
            this.pbStdQueryBtns.Name = "pbStdQueryBtns";
            this.pbStdQueryBtns.ExpandManagedPanel = this.ccStdCatQuery;
            this.ccStdQueryRes.Controls.Add(this.dlvStdRes);
            this.ccStdQueryRes.Controls.Add(this.pbStdQueryBtns);
            this.ccStdQueryRes.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ccStdQueryRes.Name = "ccStdQueryRes";
            this.swcStdPartRes.Controls.Add(this.ccStdPartVPM);
            this.swcStdPartRes.Controls.Add(this.ccStdQueryRes);
            this.swcStdPartRes.Dock = System.Windows.Forms.DockStyle.Fill;
            this.swcStdPartRes.Name = "swcStdPartRes";
            this.swcStdPartRes.SelectedControl = this.ccStdPartVPM;
            // 
            // spcStd: the category views beside the parts
            // 
            this.spcStd.Controls.Add(this.swcStdPartRes);
            this.spcStd.Controls.Add(this.ccStdCatQuery);
            this.spcStd.Dock = System.Windows.Forms.DockStyle.Fill;
            this.spcStd.Name = "spcStd";
            this.spcStd.Size = new System.Drawing.Size(530, 290);
            // 
            // tcFinder: the tab of the standard parts
            // 
            this.tppStd.Controls.Add(this.spcStd);
            this.tppStd.Name = "tppStd";
            this.tpStd.Name = "tpStd";
            this.tpStd.Text = "Standard parts";
            this.tpStd.AttachedControl = this.tppStd;
            this.tcFinder.Controls.Add(this.tppStd);
            this.tcFinder.Tabs.Add(this.tpStd);
            this.tcFinder.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tcFinder.Name = "tcFinder";
            this.tcFinder.TabHelpPropvider = this.hpPF;
            this.gbFinder.Controls.Add(this.tcFinder);
            this.gbFinder.Dock = System.Windows.Forms.DockStyle.Left;
            this.gbFinder.Name = "gbFinder";
            this.gbFinder.Text = "Finder";
            this.gbFinder.Width = 540;
            // 
            // gbPart: the preview above the properties of the selected part
            // 
            this.ptPart.Dock = System.Windows.Forms.DockStyle.Top;
            this.ptPart.Height = 140;
            this.ptPart.Name = "ptPart";
            this.dcpPart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dcpPart.Name = "dcpPart";
            this.dcpPart.PropertyStorage = this.psRowStorage;
            this.spcPart.Controls.Add(this.dcpPart);
            this.spcPart.Controls.Add(this.ptPart);
            this.spcPart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.spcPart.Name = "spcPart";
            this.spcPart.Size = new System.Drawing.Size(266, 300);
            this.gbPart.Controls.Add(this.spcPart);
            this.gbPart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbPart.Name = "gbPart";
            this.gbPart.Text = "Selected part";
            this.spcPF.Controls.Add(this.gbPart);
            this.spcPF.Controls.Add(this.gbFinder);
            this.spcPF.Dock = System.Windows.Forms.DockStyle.Fill;
            this.spcPF.Name = "spcPF";
            this.spcPF.Size = new System.Drawing.Size(816, 324);
            // 
            // commands
            // 
            this.cmdCatAddBookmark.Text = "Add category bookmark";
            this.cmdCatRemoveBookmark.Text = "Remove category bookmark";
            this.cmdCatExpandAll.Text = "Expand all";
            this.cmdCatCollapseAll.Text = "Collapse all";
            this.cmdDocShowInCatView.Text = "Show in category view";
            this.cmdDocQuickView.Text = "Quick view";
            this.cmdDocExport.Text = "Export";
            this.cmdDocExportHTML.Text = "HTML";
            this.cmdDocExportText.Text = "Text";
            this.cmdDocPropsToViewCol.Text = "Properties in lists";
            this.cmdDocPropsToViewRow.Text = "Properties in details";
            this.cmdDocAddBookmark.Text = "Add part bookmark";
            this.cmdDocRemoveBookmark.Text = "Remove part bookmark";
            this.cmdRefreshDB.Text = "Refresh database";
            this.cmdRefreshCAD.Text = "Refresh from CAD";
            this.cmdToolPartEd.Text = "Part Editor";
            this.cmdToolOptions.Text = "Other options";
            this.cmdManageDB.Text = "Manage database";
            this.cmdWinChangePropsVis.Text = "Properties";
            this.cmdWinChangePreviewVis.Text = "Preview";
            this.cmdWinSwitchPreview.Text = "Switch preview";
            this.cmdWinChangeLayout.Text = "Horizontal layout";
            // 
            // the context menus of the category and the document views
            // 
            this.mitAddBookmark.Command = this.cmdCatAddBookmark;
            this.mitRemoveBookmark.Command = this.cmdCatRemoveBookmark;
            this.mnuCategory.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] { this.mitAddBookmark, this.mitRemoveBookmark, this.mitExpandAll, this.mitCollapseAll });
            this.mitShowInCat.Command = this.cmdDocShowInCatView;
            this.mitQuickView.Command = this.cmdDocQuickView;
            this.mitPropsToDisplay.Command = this.cmdDocPropsToViewCol;
            this.mitExport.Command = this.cmdDocExport;
            this.mitExportHTML.Command = this.cmdDocExportHTML;
            this.mitExportText.Command = this.cmdDocExportText;
            this.mitExport.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] { this.mitExportHTML, this.mitExportText });
            this.mitDocAddBookmark.Command = this.cmdDocAddBookmark;
            this.mitDocRemoveBookmark.Command = this.cmdDocRemoveBookmark;
            this.mnuDocument.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] { this.mitShowInCat, this.mitQuickView, this.mitPropsToDisplay, this.mitExport, this.mitDocAddBookmark, this.mitDocRemoveBookmark });
            this.cmcMenu.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] { this.mnuCategory, this.mnuDocument });
            // 
            // PFCore
            // 
            this.Controls.Add(this.spcPF);
            this.Controls.Add(this.cmcMenu);
            this.Name = "PFCore";
            this.Size = new System.Drawing.Size(816, 324);
            this.swcStdQueryCatBuilder.EndInit();
            this.swcStdCatQuery.EndInit();
            this.swcStdPartVPM.EndInit();
            this.swcStdPartRes.EndInit();
            this.swcStdCatQuery.Switch = this.swbStdCatQuery;
            this.spcStd.EndInit();
            this.spcPart.EndInit();
            this.spcPF.EndInit();
            this.pbStdQueryBtns.EndInit();
            this.cdrStdCats.EndInit();
            this.vnrStdCats.EndInit();
            this.dgrStdCat.EndInit();
            this.dgrStdQueryRes.EndInit();
            this.dgrDocBmk.EndInit();
            this.qbStdQueryBuilder.qrReport.EndInit();
            this.tppStd.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
