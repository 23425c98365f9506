/*
 * Hosts the part finder: switchable category viewers on the left, the parts of the chosen
 * categories or the paged query results in the middle, and the preview and properties of the
 * selected document on the right. A selection in the active category viewer runs
 * OnCategorySelected, which loads cStdCat and cMultiCat and rebuilds the part filter. A selection
 * in the active document viewer runs OnDocumentSelected, which swaps the doc field and updates the
 * preview and property panes. DocumentFilter, PropertyFilter, DocGUIDFilter and Priority are
 * merged into fresh DBFilter objects on every rebind. Selection requests made while the control is
 * hidden are stored and replayed in OnVisibleChanged, and Init must bind the PFForm before the
 * commands that use myForm run.
 */
using AlleVia.Common;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Base.DB;
using static AlleVia.SMAP.Base.DB.Administrative;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.Base.Unicad;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Controls.Visibility;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.PartEditor;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Preview = AlleVia.SMAP.Controls.Preview;
using C1.Win.C1FlexGrid;

namespace AlleVia.SMAP.PartFinderLib
{
    [SuppressMessage("ReSharper", "LocalizableElement")]
    [SuppressMessage("ReSharper", "SpecifyStringComparison")]
    [SuppressMessage("ReSharper", "RedundantNotNullCheck")]
    [SuppressMessage("ReSharper", "UseObjectOrCollectionInitializer")]
    [SuppressMessage("ReSharper", "SuspiciousTypeConversion.Global")]
    [SuppressMessage("ReSharper", "MergeConditionalExpression")]
    [SuppressMessage("ReSharper", "RedundantStringFormatCall")]
    [ComVisible(false)]
    public partial class PFCore : ControlC, ISupportInitialize
    {
        #region Attributes and Constructor
        /// <summary>
        /// Built once at type initialization and sorted ascending, because HasCatalogLic searches
        /// it with Array.BinarySearch, which only gives correct results on a sorted array.
        /// </summary>
        public static LIC_PRODUCTS[] availProdsSort = GetAvailProdSort();
        /// <summary>
        /// The numeric value of a mode indexes the first dimension of layoutModeDock and is stored
        /// as a string by LayoutMode, so HORIZONTAL is row 0 and VERTICAL is row 1.
        /// </summary>
        public enum LayoutModeEnum
        {
            HORIZONTAL,
            VERTICAL,
        };

        /// <summary>Auswahlmodus innerhalb einer Kategorie (Tab "Standard"), siehe <see cref="TrySelectDoc"/></summary>
        public enum SelectIDEnum
        {
            /// <summary>
            /// Enum.IsDefined in TrySelectDoc lets these three values through even though no
            /// category has such an ID; -1 is handled separately there as selection by document ID
            /// alone.
            /// </summary>
            EMPTY = 0, // Für ID > 0
            FIRST = -2,	// wählt den ersten Eintrag der Liste (oder kein Element, wenn die Liste leer ist)
            ALONE = -3, // wählt den ersten Eintrag der Liste, wenn die Liste genau ein Element enthält
        }

        /// <summary>
        /// Receives the static License as it stands when this instance is constructed; assigning
        /// License later does not reach an editor that already exists.
        /// </summary>
        protected PartEditorApp partEd = new PartEditorApp(License);

        /// <summary>
        /// Gates Init_SelectLastStandard; exposed as UseRecallLastStd.
        /// </summary>
        protected bool mUseRecallLastStd = true;
        /// <summary>
        /// SetStdCat and SetStdQueryCat call OnDocumentSelected only while this is true;
        /// TrySelectDoc sets it from its argument and puts it back to true in its finally block.
        /// </summary>
        protected bool forceDocSelect = true;
        /// <summary>
        /// While false, the preview, properties and layout switch commands ignore their Executed
        /// events, so the switch buttons can change state without changing the panes.
        /// </summary>
        internal bool ExecuteSwitches = true;

        /// <summary>
        /// The order matters here: the designer objects must exist before events are wired, and the
        /// data must be initialized before the visible-only loading block restores settings and the
        /// last selection.
        /// </summary>
        public PFCore()
        {
            this.InitializeComponent();

            // Both part views read the same report over cMultiCat, so the characteristics view and
            // the list show the same parts.
            this.vpmStdParts.DataSource = this.dgrStdCat;

            // Standard Abfrage
            cvStdQueryCat.AnyCheckedChanged += cvStdQueryCat_AnyCheckedChanged;
            // The submit button starts disabled in InitializeComponent and is enabled only while
            // cvStdQueryCat reports a checked node.
            btnStdQeuryCatSubmit.Click += btnStdQeuryCatSubmit_Click;

            // Standard - Katalogteil auswählen
            qbStdQueryBuilder.FilterChanged += qbStdQueryBuilder_FilterChanged;

            // Standard
            vpmStdParts.SelectionChanging += vpmStdParts_SelectionChanging;
            // SelectionChanging sets the wait cursor and SelectionChanged restores the default
            // one, so the cursor stays busy for the whole selection change in the characteristics
            // view.
            vpmStdParts.SelectionChanged += vpmStdParts_selectionChanged;
            // Copies the characteristics view selection into dlvStdParts, which SetStdCat makes
            // the active document viewer.
            vpmStdParts.SelectedIDChanged += vpmStdParts_SelectedIDChanged;
            pbStdQueryBtns.RefreshRequested += pbStdQueryBtns_RefreshRequested;

            // Property
            ptPart.VisibleChanged += new EventHandler(ptPart_VisibleChanged);
            // The visibility of the preview and of the property pane is forwarded as the public
            // PreviewVisibleChanged and PropertiesVisibleChanged events.
            dcpPart.VisibleChanged += new EventHandler(dcpPart_VisibleChanged);
            dcpPart.VCharSelectionChanged += new EventHandler(dcpPart_VCharSelectionChanged);

            // Both the storage's own edit request and the ribbon command lead to the same column
            // dialog; the row storage below is wired the same way.
            psColumnStorage.EditRequest += new PropertyStorage.EditRequestEventHandler(EditPropsToViewCol);
            ((DevComponents.DotNetBar.Command)cmdDocPropsToViewCol).Executed += cmdDocPropsToViewCol_Click;

            psRowStorage.EditRequest += new PropertyStorage.EditRequestEventHandler(EditPropsToViewRow);
            ((DevComponents.DotNetBar.Command)cmdDocPropsToViewRow).Executed += cmdDocPropsToViewRow_Click;

            ((DevComponents.DotNetBar.Command)cmdDocQuickView).Executed += cmdDocQuickView_Click;
            ((DevComponents.DotNetBar.Command)cmdDocShowInCatView).Executed += cmdDocShowInCatView_Click;

            ((DevComponents.DotNetBar.Command)cmdDocExportHTML).Executed += cmdDocExportHTML_Click;
            ((DevComponents.DotNetBar.Command)cmdDocExportText).Executed += cmdDocExportText_Click;

            ((DevComponents.DotNetBar.Command)cmdCatAddBookmark).Executed += cmdCatAddBookmark_Click;
            ((DevComponents.DotNetBar.Command)cmdCatRemoveBookmark).Executed += cmdCatRemoveBookmark_Click;

            ((DevComponents.DotNetBar.Command)cmdCatExpandAll).Executed += cmdCatExpandAll_Click;
            ((DevComponents.DotNetBar.Command)cmdCatCollapseAll).Executed += cmdCatCollapseAll_Click;

            ((DevComponents.DotNetBar.Command)cmdToolPartEd).Executed += cmdToolPartEd_Click;
            ((DevComponents.DotNetBar.Command)cmdRefreshCAD).Executed += cmdRefreshCAD_Click;

            ((DevComponents.DotNetBar.Command)cmdWinChangePreviewVis).Executed += cmdWinChangePreviewVis_Executed;
            ((DevComponents.DotNetBar.Command)cmdWinChangePropsVis).Executed += cmdWinChangePropsVis_Executed;
            ((DevComponents.DotNetBar.Command)cmdWinChangeLayout).Executed += cmdWinChangeLayout_Executed;
            ((DevComponents.DotNetBar.Command)cmdToolOptions).Executed += cmdToolOptions_Executed;

            ((DevComponents.DotNetBar.Command)cmdRefreshDB).Executed += cmdRefreshDB_Click;

            ((DevComponents.DotNetBar.Command)cmdManageDB).Executed += cmdManageDB_Executed;

            ((DevComponents.DotNetBar.Command)cmdDocAddBookmark).Executed += CmdDocAddBookmark_Executed;
            ((DevComponents.DotNetBar.Command)cmdDocRemoveBookmark).Executed += CmdDocRemoveBookmark_Executed;

            // The handler is empty, so a tab change has no effect here.
            tcFinder.SelectedTabChanged += tcFinder_SelectedIndexChanged;

            // Tracks the left pane width so it can be restored after the part pane has been
            // collapsed.
            ccStdCatQuery.SizeChanged += CcStdCatQuery_SizeChanged;


            // Binds the expand and collapse menu items to their commands.
            this.InitCommands();


            // Every control that swcStdCatQuery can show, plus both part views, re-evaluates the
            // bookmark commands on focus, because which bookmark commands are visible depends on
            // the focused viewer.
            foreach (Control c in swcStdCatQuery.Controls)
            {
                c.GotFocus += delegate { ValidateBookmarkCommands(); };
            }
            vpmStdParts.GotFocus += delegate { ValidateBookmarkCommands(); };
            dlvStdParts.GotFocus += delegate { ValidateBookmarkCommands(); };

            // Until the first resize is recorded by CcStdCatQuery_SizeChanged, restoring the left
            // pane uses its designer minimum width of 200.
            _lastSplitWidth = ccStdCatQuery.MinSize.Width;

            // Stretches the last column of each grid to the grid's width.
            this.dlvBookmarks.ExtendLastCol = true;
            this.dlvStdParts.ExtendLastCol = true;
            this.clvStdCats.ExtendLastCol = true;
            this.dlvStdRes.ExtendLastCol = true;


            // InitPriority must run before InitStdPart, which adds fcPriority to dtStdQuery. The
            // list is cleared first so the load steps can append only the configuration files that
            // fail now.
            this.PFCoreOptions = new Options();
            this.ErrConfigFileList.Clear();
            InitPropsToView();
            InitPriority();
            InitStdCat();
            InitStdPart();
            InitDocBookmarks();
            InitDocument();
            // Shows one message that names every configuration file that failed to load; nothing
            // is shown when the list is empty.
            ShowErrConfigMessage(LocalLRS.GetStr("strErrReadUserConfig"));

            // DBDoc.DocumentRemoved is static, so this handler keeps the control referenced until
            // Dispose unsubscribes it.
            DBDoc.DocumentRemoved += new DBDoc.DocumentRemovedEventHandler(DBDoc_DocumentRemoved);

            // The tooltip text comes from the resource table and falls back to an empty string.
            btnStdQeuryCatSubmit.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "queryBtnStdQeuryCatSubmitTooltip", string.Empty];

            Init_InitSwitchButtons();

            // These steps run only when the control is already visible at construction; otherwise
            // none of them run, isLoaded stays false and _PreviewStyle keeps its default value.
            if (!isLoaded)
            {
                if (this.Visible)
                {
                    Init_LoadControlsSettings();
                    Init_ResetStdPages();
                    Init_SelectLastStandard();
                    Init_SetExpandableControls();
                    Init_InitGroupHeader();

                    // The cached style feeds AllowQuickView, so a style change re-runs
                    // ValidateCommands to enable or disable quick view.
                    ptPart.PreviewControl.evPreviewStyleChanged += delegate (Preview.StyleEnum style) { _PreviewStyle = style; ValidateCommands(); };
                    _PreviewStyle = ptPart.PreviewControl.Style;
                    ptPart.PreviewControl.StyleComboVisible = true;

                    isLoaded = true;
                }
            }
        }

        /// <summary>
        /// Connects the expand and collapse items of the category context menu to their commands.
        /// </summary>
        private void InitCommands()
        {
            this.mitCollapseAll.Command = (DevComponents.DotNetBar.Command)this.cmdCatCollapseAll;
            this.mitExpandAll.Command = this.cmdCatExpandAll;
        }
        #region Init
        /// <summary>
        /// Saves the designer title plus " [" as a prefix; GbFinder_SizeChanged appends the
        /// database name and " ]", and each later resize fits the name to the new width.
        /// </summary>
        private void Init_InitGroupHeader()
        {
            gbFinderText = gbFinder.Text + " [";

            updateDBNameInGroupHeader();
            gbFinder.SizeChanged += GbFinder_SizeChanged;
        }

        /// <summary>
        /// Recalls the last standard document only when nothing is selected or planned yet: no
        /// document, no category and no pending TrySelectDoc request. A missing or unreadable entry
        /// is ignored.
        /// </summary>
        private void Init_SelectLastStandard()
        {
            if (mUseRecallLastStd && PFCoreOptions.chkRecall.Checked && doc.ID <= 0 && cStdCat.ID <= 0 && plannedDocID <= 0 && plannedCatID <= 0)
            {
                try
                {
                    DBDocument lastdoc = new DBDocument();
                    // The stored value is the FilePath that OnDocumentChanged saves for documents
                    // that have a category.
                    DBDoc.GetDoc(ReadReg(LAST_STDDOC_KEY), lastdoc);
                    SelectDocument(lastdoc);
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Restores split positions, grid layouts, the property pane and the chosen left-side
        /// control, mirroring what myForm_Closing saves.
        /// </summary>
        private void Init_LoadControlsSettings()
        {
            spcPF.LoadSetting(Branding.AppName);
            spcStd.LoadSetting(Branding.AppName);
            spcPart.LoadSetting(Branding.AppName);

            dlvBookmarks.LoadSetting(Branding.AppName);
            dlvStdParts.LoadSetting(Branding.AppName);
            dlvStdRes.LoadSetting(Branding.AppName);

            dcpPart.LoadSettings(Branding.AppName);

            // The current control name is passed by reference as the starting value for the stored
            // setting.
            string swcStdCatQueryControl = swcStdCatQuery.SelectedControlName;

            FormSet.GetIt(Branding.AppName, swcStdCatQuery.Name, ref swcStdCatQueryControl);
            swcStdCatQuery.SelectedControlName = swcStdCatQueryControl;

            // InitStdPart has already set SourceFileName to StdQuery.qry, so the query report
            // loads from that file.
            qbStdQueryBuilder.qrReport.LoadFromFile();
        }

        /// <summary>
        /// Adds three double-click toggles on the splitters. Each lambda captures a local that
        /// remembers the size before the last change, and that local starts at 0 before the first
        /// toggle.
        /// </summary>
        private void Init_SetExpandableControls()
        {
            int StdCatQueryWidth = 0;
            // Example: with the left pane 230 wide, a double-click stores 230 and sets the width
            // to 0; the next double-click restores 230.
            spcStd.spDock.DoubleClick += delegate (System.Object a, System.EventArgs b)
            {
                if ((ccStdCatQuery.Width > 0))
                {
                    StdCatQueryWidth = ccStdCatQuery.Width;
                    ccStdCatQuery.Width = 0;
                    spcStd.spDock.Expanded = false;
                } else
                {
                    ccStdCatQuery.Width = StdCatQueryWidth;
                    spcStd.spDock.Expanded = true;
                }
            };

            int gbFinderWidth = 0;
            // Example: with a screen ratio of 1 the offset is 10, so with spcPF 816 wide the
            // finder grows to 806 and covers the part pane; a second double-click puts back the
            // remembered width.
            spcPF.spDock.DoubleClick += delegate (System.Object a, System.EventArgs b)
            {
                int offset = (int)Math.Round(10 * AlleVia.SMAP.Base.Utils.GetScreenRatioX2());
                if ((gbFinder.Width < spcPF.Width - offset))
                {
                    gbFinderWidth = gbFinder.Width;
                    gbFinder.Width = spcPF.Width - offset;
                    spcPF.spDock.Expanded = true;
                } else
                {
                    gbFinder.Width = gbFinderWidth;
                    spcPF.spDock.Expanded = false;
                }
            };

            int ptPartHeight = 0;
            // Collapses the preview to height 0 or restores it, and sets the splitter's Expanded
            // flag to match.
            spcPart.spDock.DoubleClick += delegate (System.Object a, System.EventArgs b)
            {
                if ((ptPart.Height > 0))
                {
                    ptPartHeight = ptPart.Height;
                    ptPart.Height = 0;
                    spcPart.spDock.Expanded = false;
                } else
                {
                    ptPart.Height = ptPartHeight;
                    spcPart.spDock.Expanded = true;
                }
            };
        }

        /// <summary>
        /// Loads the text and tooltip of each left-side switch button from resource keys indexed by
        /// position, for example swbStdCatQueryButtons[2]. Any failure leaves the button texts
        /// unchanged.
        /// </summary>
        private void Init_InitSwitchButtons()
        {
            try
            {
                var swbButtons = swbStdCatQuery.GetGetAllButtons();
                for (var i = 0; i < swbButtons.Length; i++)
                {
                    swbButtons[i].Text = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", $"swbStdCatQueryButtons[{i}]", null];
                    swbButtons[i].Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", $"swbStdCatQueryButtonsTooltip[{i}]", null];
                }
            } catch (System.Exception)
            {
            }

            // The six images are listed in the same order in which InitializeComponent adds the
            // six controls to swcStdCatQuery.
            ImageList iList = new ImageList();
            iList.Images.AddRange(new[] { Properties.Resources._16_VisualNavigation.ToBitmap() , 
                                            Properties.Resources._16_StandardCategories.ToBitmap() , 
                                            Properties.Resources._16_Specifications.ToBitmap() , 
                                            Properties.Resources._16_BookmarksCategory.ToBitmap() , 
                                            Properties.Resources._16_BookmarksPart.ToBitmap() , 
                                            Properties.Resources._16_Queries.ToBitmap()
                                          });
            swbStdCatQuery.ImageList = iList;
        }
        #endregion


        /// <summary>
        /// Removes every row selected in dlvBookmarks.
        /// </summary>
        private void CmdDocRemoveBookmark_Executed(object sender, EventArgs e)
        {
            RemoveDocBookmarks();
        }

        /// <summary>
        /// The command is disabled first and becomes enabled again only when
        /// ValidateBookmarkCommands recalculates it.
        /// </summary>
        private void CmdDocAddBookmark_Executed(object sender, EventArgs e)
        {
            this.cmdDocAddBookmark.Enabled = false;
            AddDocBookmark(this.doc);
        }

        /// <summary>
        /// Starts the database administration tool that sits beside this assembly and blocks until
        /// it exits, then reloads everything through RefreshDB. The tool name depends on the
        /// branding type. The finally block restores the form's TopMost state even when starting
        /// the tool fails.
        /// </summary>
        private void cmdManageDB_Executed(object sender, EventArgs e)
        {
            bool myTopMost = this.myForm.TopMost;
            try
            {
                var dbadminStr = Branding.BrandingType == BRANDING_TYPE.SMAP ? "DBAdministrator" : "DBAdmin";
                // Any running process with that name stops the command before anything is started.
                if (Process.GetProcessesByName(dbadminStr).Length > 0)
                {
                    MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "strDBAdminAlreadyRunning", "@Database Administrator is already running. The process can't continue. Please close Database Administrator and repeat the action."],
                        MessageBoxIcon.Asterisk, AppName);
                    return;
                }
                // The form stops being topmost so the tool's window can come to the front.
                myForm.TopMost = false;
                using (var waitForm = new frmWaitProcess())
                {
                    waitForm.pcbIcon.Image = Properties.Resources.App_DatabaseAdministrator.ToBitmap();
                    waitForm.pcbIcon.Visible = true;
                    waitForm.lblMessage.Text = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "strWaitingForDBAdmin", "Waiting for Database Administrator. The process continues when Database Administrator is terminated."];
                    waitForm.TopMost = false;
                    waitForm.Show(this.myForm);
                    // Lets the wait form paint once before WaitForExit blocks the UI thread.
                    Application.DoEvents();

                    using (var proc = new Process())
                    {
                        ProcessStartInfo procSI = new ProcessStartInfo
                        {
                            FileName = FileServer.BuildPath(FileServer.GetParentFolderName(Assembly.GetAssembly(typeof(PFCore)).Location), dbadminStr),
                            WindowStyle = ProcessWindowStyle.Normal,
                            Arguments = "/nosplash"
                        };
                        proc.StartInfo = procSI;
                        proc.Start();
                        proc.WaitForExit();
                    }
                    waitForm.Close();
                    myForm.TopMost = myTopMost;
                }
                // Reloads after the tool exits, because the database may have changed while it was
                // running.
                this.RefreshDB();
            } finally
            {
                myForm.TopMost = myTopMost;
            }
        }

        /// <summary>
        /// Detaches the static DocumentRemoved handler and the current document's DataChange
        /// handler. Unlike the designer components, the two property storages are disposed whatever
        /// the value of disposing.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            DBDoc.DocumentRemoved -= new DBDoc.DocumentRemovedEventHandler(DBDoc_DocumentRemoved);
            this.doc.DataChange -= new EventHandler(doc_DataChange);

            this.psRowStorage.Dispose();
            this.psColumnStorage.Dispose();

            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion

        #region Events
        public event CancelEventHandler BeforeQuery;
        public event EventHandler AfterQuery;
        #endregion

        #region Members
        /// <summary>
        /// The user-setting section for ReadReg and writeReg and the title of several messages:
        /// "Standard Parts - Part Finder" under SMAP branding, otherwise "Part Finder".
        /// </summary>
        public static string AppName => (Branding.BrandingType == BRANDING_TYPE.SMAP ? "Standard Parts - " : "")+@"Part Finder";
        /// <summary>
        /// Shared by the load and store steps: each appends the configuration file names it fails
        /// on, and ShowErrConfigMessage lists them.
        /// </summary>
        protected StringCollection ErrConfigFileList = new StringCollection();

        #region Standard
        protected internal Category EmptyCategory;
        protected HelpProvider hpPF;
        /// <summary>Zuletzt gemerkte Breite des linken Containers</summary>
        int _lastSplitWidth = 0;
        /// <summary>True, wenn das Control zum Verstecken des linken Controls für die Normteilverwendung ausgeklappt wurde</summary>
        bool _VPMControlCollapsed = false;
        /// <summary>Datenquelle des als Linkskomponente benutzten Viewers</summary>
        protected I_Report_NEW actCatViewerSource;
        /// <summary>Zeiger auf den als Linkskomponente benutzten Viewer</summary>
        protected I_CategoryViewer_NEW actCatViewer;

        /// <summary>
        /// One term per selected category, rebuilt by OnCategoryChanged. While it is empty,
        /// GetStdPartFilter adds no document terms.
        /// </summary>
        protected DocDNFTerm[] dtStdPart = new DocDNFTerm[0];

        /// <summary>
        /// The part-list priority combo is taken from sbStdPartVPMBtns and the query priority combo
        /// from the query builder, both in InitStdPart.
        /// </summary>
        protected PriorityCombo pcStdPriority, pcStdQueryPriority;
        /// <summary>
        /// Holds only the priority clause added in InitStdPart; StdQueryFilter joins it with
        /// DocumentFilter.
        /// </summary>
        protected DocDNFTerm dtStdQuery = new DocDNFTerm();
        /// <summary>
        /// The property term from the query builder, stored on each FilterChanged and used as
        /// SimpleValTerm by StdQueryFilter.
        /// </summary>
        protected FilterTerm ftStdQuery;

        #region License
        /// <summary>
        /// Static, so the license and the mode derived from it are shared by every PFCore instance.
        /// </summary>
        protected static LicenseClient lic;
        protected static PFmode mLicMode;
        #endregion

        #region "Priorität"
        /// <summary>Filterklausel für die Priorität im Normteilkatalog.</summary>
        protected DocClause fcPriority;
        #endregion

        #region Filter
        /// <summary>Normteilbenutzer.</summary>
        protected StandardUserEnum mStdUser = StandardUserEnum.Both;
        /// <summary>Erweiterter Dokumentfilter.</summary>
        protected DocDNFTerm docTerm = new DocDNFTerm();
        /// <summary>Eigenschaftsfilter.</summary>
        protected DNFFilter propFilter = null;
        /// <summary>Filter für GUIDs.</summary>
        protected string[] guidFilter = null;
        #endregion

        /// <summary>
        /// True when OnDocumentSelected replaced the requested document with its reregistered
        /// current counterpart; the preview is given the same flag.
        /// </summary>
        protected bool isRereg;
        #endregion

        #region Standard - Category
        /// <summary>
        /// cStdCat is the single selected category; cMultiCat holds every selected category, and
        /// its filter drives dgrStdCat.
        /// </summary>
        protected Category cStdCat;
        protected MultiCategory cMultiCat;
        protected CatDict cdStdCats;

        protected CatDictReport cdrStdCats;
        protected CatSynchro csStdCatSync;
        protected VisNavReport vnrStdCats;

        /// <summary>
        /// The report over cMultiCat that both part views display, with columns from
        /// psColumnStorage.
        /// </summary>
        protected DocGroupReport dgrStdCat;

        #region Continual Grid
        /// <summary>
        /// Pages the query results; its page size is refreshed from the options on every
        /// StdQueryRebind.
        /// </summary>
        protected Pager pgStdQueryRes;
        protected DocGroupReport dgrStdQueryRes;
        #endregion

        #region Paging Grid
        protected Pager pgUserQueryRes;
        protected DocGroupReport dgrUserQueryRes;
        #endregion

        #region Document Bookmarks
        /// <summary>Array mit den aktuellen Dokument-Bookmarks.</summary>
        protected BookmarkArray baDocBmk;
        /// <summary>Report für das Anzeigen der Dokument-Bookmarks.</summary>
        protected DocGroupReport dgrDocBmk;
        #endregion

        #region Document ProjectLink
        protected ProjDict pdProjs;
        internal ProjGroupReport pgrProjs;
        internal ProjectPager ppgProjDocs;
        internal DocGroupReport dgrProjDocs;
        #endregion
        #endregion

        #region Document
        /// <summary>
        /// Setting key under which OnDocumentChanged saves the file path of the last document that
        /// has a category.
        /// </summary>
        const string LAST_STDDOC_KEY = "LastStdDoc";
        #endregion

        #region Document - Properties
        /// <summary>
        /// The selected document. A new, unloaded DBDocument stands for no selection. It is
        /// replaced rather than changed on each selection, and null requests are ignored.
        /// </summary>
        protected Document.DBDocument doc = new Document.DBDocument();
        #endregion

        #region VersionBranches
        #endregion

        #region ViewerContextmenu
        /// <summary>
        /// The viewer whose selection drives doc; only SetActiveDocViewer changes it, so its event
        /// wiring stays consistent.
        /// </summary>
        protected I_DocumentListViewer actDocViewer;
        protected I_Report_NEW actDocViewerSource;
        /// <summary>
        /// One quick-view form reused for every request; its viewer and preview style are set just
        /// before it is shown.
        /// </summary>
        protected QuickViewForm qvf = new QuickViewForm();
        #endregion

        #region PropsToView
        /// <summary>
        /// The active document viewer when it is a DocumentListView, otherwise null; its
        /// double-clicks are forwarded as DocumentActionRequest.
        /// </summary>
        DocumentListView actDocListView;
        internal PropsToView ptvColForm, ptvRowForm;
        #endregion

        #region LayoutMode 
        protected const string KEY_LAYOUT_MODE = "LayoutMode";
        /// <summary>
        /// The row is the layout mode and the column is the pane; SetLayoutMode reads columns 0, 1
        /// and 3 for spcPF, spcStd and spcPart. Example: VERTICAL docks them Bottom, Top and Top.
        /// </summary>
        protected DockStyle[,] layoutModeDock =
            {
            {DockStyle.Left, DockStyle.Left, DockStyle.Left, DockStyle.Top, DockStyle.Left},
            {DockStyle.Bottom, DockStyle.Top, DockStyle.Top, DockStyle.Top, DockStyle.Top}
            };
        #endregion

        /// <summary>
        /// One dialog reused for every export; OnDocExport overwrites its extension and filter each
        /// time.
        /// </summary>
        protected FileServer.BrowseDialog sfdDocExport = new FileServer.BrowseDialog();

        #region init
        protected Preview.StyleEnum _PreviewStyle;

        /// <summary>
        /// The header prefix and its measured pixel width with "..." added, used to fit the
        /// database name into the group title.
        /// </summary>
        private string gbFinderText;
        private int grbFinderTextSize;

        /// <summary>
        /// isInit is true between BeginInit and EndInit; isFilterChanged records that a filter
        /// changed during that time, so EndInit can apply it once.
        /// </summary>
        private bool isInit = false;
        private bool isFilterChanged = false;
        protected bool allowMulSelect = false;
        /// <summary>
        /// The last selection request and whether it still waits for the control to become visible
        /// and created.
        /// </summary>
        protected bool isPlannedSelect = false;
        protected int plannedCatID = 0, plannedDocID = 0;
        /// <summary>
        /// Set by ResetTabPages, so Init_ResetStdPages does not rebuild tabs that the
        /// StandardUserFilter setter already built.
        /// </summary>
        protected bool areTabPagesSet = false;
        /// <summary>
        /// Set by Init; the commands, dialogs and RefreshDB all use it.
        /// </summary>
        protected FormC myForm = null;
        protected bool isLoaded = false;
        #endregion

        #region Action & Rights
        #endregion

        #region Options
        public Options PFCoreOptions { get; }
        #endregion
        #endregion

        #region Group Header
        /// <summary>
        /// The space left for the name is the group width minus 20 minus the prefix width. Example:
        /// 540 − 20 − 120 leaves 400 pixels for the database name and " ]".
        /// </summary>
        private void GbFinder_SizeChanged(object sender, EventArgs e)
        {
            int width = gbFinder.Width - 20 - grbFinderTextSize;

            gbFinder.Text = gbFinderText
            + getStringCorrectedByMaxW(DBInfo.DisplayName() + " ]", width);
        }
        /// <summary>
        /// Measures the prefix again and refits the title; RefreshDB calls it after switching the
        /// database.
        /// </summary>
        private void updateDBNameInGroupHeader()
        {
            grbFinderTextSize = TextRenderer.MeasureText(gbFinderText + "...", gbFinder.Font).Width;
            GbFinder_SizeChanged(null, null);
        }

        /// <summary>
        /// Returns the text unchanged if it fits. Otherwise it drops leading characters until "..."
        /// plus the rest is narrower than maxW, for example "SERVER01\PARTS ]" becomes "...01\PARTS
        /// ]". If nothing fits, the full text comes back.
        /// </summary>
        private string getStringCorrectedByMaxW(string Text, int maxW)
        {
            if (TextRenderer.MeasureText(Text, gbFinder.Font).Width < maxW) return Text;
            for (int i = 0; i < Text.Length; ++i)
            {
                if (TextRenderer.MeasureText("..." + Text.Substring(i), gbFinder.Font).Width < maxW) return "..." + Text.Substring(i);
            }
            return Text;
        }
        #endregion

        #region Menu & Command
        /// <summary>
        /// Raised at the end of ValidateCommands, and only when that method ran past its
        /// loaded-form check.
        /// </summary>
        public event EventHandler AfterValidateCommands;

        /// <summary>
        /// Attaches the document menu to the active document viewer and the category menu to the
        /// active category viewer. ResetMenus detaches both, and the Set…Viewer methods call it
        /// before the fields change so the old viewers lose their menus.
        /// </summary>
        protected void SetMenus()
        {
            if (this.actDocViewer != null)
            {
                this.cmcMenu.SetContextMenuEx((Control)this.actDocViewer, this.mnuDocument);
            }
            if (this.actCatViewer != null)
            {
                this.cmcMenu.SetContextMenuEx((Control)this.actCatViewer, this.mnuCategory);
            }
        }

        protected void ResetMenus()
        {
            if (this.actDocViewer != null)
            {
                this.cmcMenu.SetContextMenuEx((Control)this.actDocViewer, null);
            }
            if (this.actCatViewer != null)
            {
                this.cmcMenu.SetContextMenuEx((Control)this.actCatViewer, null);
            }
        }

        /// <summary>
        /// Does nothing until myForm is a loaded PFForm, so before that the commands keep their
        /// designer state.
        /// </summary>
        internal void ValidateCommands()
        {
            if ((this.myForm as PFForm)?.IsLoaded ?? false)
            {
                // Database management is allowed under any branding other than SMAP, or when the
                // form's action control is an ActionCAD.
                this.cmdManageDB.Enabled = (Branding.BrandingType != BRANDING_TYPE.SMAP) | ((this.myForm as PFForm).ActionControl is ActionCAD);

                cmdDocPropsToViewCol.Enabled = psColumnStorage.AllowChangePropsToView;
                cmdDocPropsToViewRow.Enabled = psRowStorage.AllowChangePropsToView;

                cmdDocQuickView.Enabled = (actDocViewer != null) && AllowQuickView;

                cmdDocExport.Enabled = LicMode.allowExport();

                // Expand and collapse apply only to tree-shaped category viewers and are hidden
                // for the others.
                var flag = actCatViewer is TreeView;
                cmdCatExpandAll.Enabled = flag;
                cmdCatCollapseAll.Enabled = flag;
                cmdCatExpandAll.Visible = flag;
                cmdCatCollapseAll.Visible = flag;

                // The part editor needs a saved document (ID above 0) and a partEditMode of 0 or
                // more.
                cmdToolPartEd.Enabled = (this.Document.ID > 0) && ((int)LicMode.partEditMode(this.Document) > -1);

                this.ValidateBookmarkCommands();

                AfterValidateCommands?.Invoke(this, new EventArgs());
            }
        }

        /// <summary>
        /// Recalculates the four bookmark commands between BeginUpdate and EndUpdate of the form's
        /// bookmark bar.
        /// </summary>
        private void ValidateBookmarkCommands()
        {
            if ((this.myForm as PFForm)?.IsLoaded ?? false)
            {
                (this.myForm as PFForm)?.rbbBookmarks?.BeginUpdate();

                // True while the document bookmark list is the active document viewer.
                var is_doc_bookmark = this.actDocViewer != null && this.actDocViewer == this.dlvBookmarks;

                this.cmdDocAddBookmark.Enabled = this.actDocViewer != null && this.AllowDocBookmark();
                this.cmdDocRemoveBookmark.Enabled = this.actDocViewer != null && this.AllowDocBookmark();

                // Remove is shown only for the bookmark list. Add is shown for the other viewers
                // unless a category viewer has focus, and then the category commands take its
                // place.
                this.cmdDocAddBookmark.Visible = !is_doc_bookmark && !isCategoryControlFocused();
                this.cmdDocRemoveBookmark.Visible = is_doc_bookmark;

                // flag is true when the category bookmark viewer is both active and focused; add
                // is then disabled and remove enabled.
                var flag = this.actCatViewer != null && this.actCatViewer == this.cvStdCatBms & this.cvStdCatBms.Focused;
                this.cmdCatAddBookmark.Enabled = AllowCatBookmark() && !flag;
                this.cmdCatRemoveBookmark.Enabled = AllowCatBookmark() && flag;

                // Each category command is visible exactly when its document counterpart is
                // hidden.
                this.cmdCatAddBookmark.Visible = !this.cmdDocAddBookmark.Visible;
                this.cmdCatRemoveBookmark.Visible = !this.cmdDocRemoveBookmark.Visible;

                (this.myForm as PFForm)?.rbbBookmarks?.EndUpdate();
            }
        }

        private void cmdDocPropsToViewCol_Click(object sender, EventArgs e)
        {
            this.EditPropsToViewCol();
        }

        private void cmdDocPropsToViewRow_Click(object sender, EventArgs e)
        {
            this.EditPropsToViewRow();
        }

        private void cmdDocQuickView_Click(object sender, EventArgs e)
        {
            this.ShowQuickView();
        }

        /// <summary>
        /// Selects the current document's category and the document itself in the standard tab.
        /// Passing false keeps SetStdCat and SetStdQueryCat from re-running OnDocumentSelected
        /// while the views switch.
        /// </summary>
        private void cmdDocShowInCatView_Click(object sender, EventArgs e)
        {
            Category selCat = null;
            DBDocument selDoc = null;
            this.TrySelectDoc(this.doc.ID_Cat, this.doc.ID, ref selCat, ref selDoc, false);
        }

        /// <summary>
        /// Builds a filter such as "HTML|*.html", asks for a target file, exports the active viewer
        /// as a table and opens the file. Any exception is ignored, including when the active
        /// viewer is not an I_TableReportViewer.
        /// </summary>
        protected void OnDocExport(ExportTableModel expTable, string label, string ext)
        {
            this.sfdDocExport.DefaultExt = ext;
            this.sfdDocExport.Filter = label + "|*." + ext;
            this.sfdDocExport.AddExtension = true;
            if (this.sfdDocExport.ShowDialog(FileServer.BROWSE_STYLE.SAVE, this.myForm) == DialogResult.OK)
            {
                try
                {
                    ((I_TableReportViewer)this.actDocViewer).Export(expTable, this.sfdDocExport.FileName);
                    FileUtils.StartProcess(this.sfdDocExport.FileName, "");
                }
                catch (Exception)
                {
                }
            }
        }

        private void cmdDocExportHTML_Click(object sender, EventArgs e)
        {
            this.OnDocExport(new ExportTableHTML(), this.cmdDocExportHTML.Text, "html");
        }

        private void cmdDocExportText_Click(object sender, EventArgs e)
        {
            this.OnDocExport(new ExportTableTXT(), this.cmdDocExportText.Text, "txt");
        }

        /// <summary>
        /// Disabled at once; ValidateBookmarkCommands decides later whether it becomes enabled
        /// again.
        /// </summary>
        private void cmdCatAddBookmark_Click(object sender, EventArgs e)
        {
            this.cmdCatAddBookmark.Enabled = false;
            this.AddCatBookmark();
        }

        private void cmdCatRemoveBookmark_Click(object sender, EventArgs e)
        {
            this.RemoveCatBookmark();
        }

        /// <summary>
        /// The cast holds only for tree viewers, which is why ValidateCommands enables this command
        /// only when actCatViewer is a TreeView.
        /// </summary>
        private void cmdCatExpandAll_Click(object sender, EventArgs e)
        {
            ((AlleVia.SMAP.Controls.CatViewer)this.actCatViewer).ExpandSelectedNode(true);
        }

        private void cmdCatCollapseAll_Click(object sender, EventArgs e)
        {
            ((AlleVia.SMAP.Controls.CatViewer)this.actCatViewer).CollapseSelectedNode(true);
        }

        /// <summary>
        /// Opens the part editor on the current document and reloads the database when the editor
        /// reports at least VAL_CHANGE.
        /// </summary>
        private void cmdToolPartEd_Click(object sender, EventArgs e)
        {
            this.myForm.Cursor = Cursors.WaitCursor;
            this.partEd.Form.TopMost = this.myForm.TopMost;
            Category cat = this.DocumentCategory;
            DBDocument editDoc = this.Document;
            // For a document without a valid category ID, the document is taken from the active
            // viewer's data at its selected ID instead.
            if (editDoc.ID_Cat < 0)
            {
                editDoc = (DBDocument)((I_DocEnumerable)this.actDocViewer.DataSource.DataSource)[this.actDocViewer.SelectedID];
            }
            if (this.partEd.Edit(editDoc, LicMode.partEditMode(editDoc), PART_TYPE.ANY, "") >= EDIT_RESULT.VAL_CHANGE)
            {
                this.RefreshDB();
            }
            this.myForm.Cursor = Cursors.Default;
        }

        private void cmdRefreshCAD_Click(object sender, EventArgs e)
        {
            ((PFForm)this.myForm).OnCADRefresh();
        }

        /// <summary>
        /// The sender is the switch item that fired, and its Value becomes the new visibility.
        /// </summary>
        private void cmdWinChangePreviewVis_Executed(object sender, EventArgs e)
        {
            if (this.ExecuteSwitches)
            {
                this.PreviewVisible = ((DevComponents.DotNetBar.SwitchButtonItem)sender).Value;
            }
        }

        private void cmdWinChangePropsVis_Executed(object sender, EventArgs e)
        {
            if (this.ExecuteSwitches)
            {
                this.PropertiesVisible = ((DevComponents.DotNetBar.SwitchButtonItem)sender).Value;
            }
        }

        /// <summary>
        /// Passes the switch value to the form, which changes the layout mode.
        /// </summary>
        private void cmdWinChangeLayout_Executed(object sender, EventArgs e)
        {
            if (this.ExecuteSwitches)
            {
                ((PFForm)this.myForm).ChangeLayoutMode(((DevComponents.DotNetBar.SwitchButtonItem)sender).Value);
            }
        }

        private void cmdToolOptions_Executed(object sender, EventArgs e)
        {
            this.PFCoreOptions.ShowDialog(this.myForm);
        }

        private void cmdRefreshDB_Click(object sender, EventArgs e)
        {
            this.RefreshDB();
        }
        #endregion

        #region Standard - Category
        /// <summary>
        /// Setting a different mode reloads the categories through RefreshCategories; setting the
        /// same mode only writes it back.
        /// </summary>
        public AlleVia.SMAP.Controls.CatViewer.VersionBranchesModeEnum VersionBranchesMode
        {
            get { return cvStdCats.VersionBranchesMode; }
            set { AlleVia.SMAP.Controls.CatViewer.VersionBranchesModeEnum orgMode = cvStdCats.VersionBranchesMode; cvStdCats.VersionBranchesMode = value; if (orgMode != value) RefreshCategories(); }
        }

        /// <summary>
        /// Hides the technical columns in the category list, loads the categories, wires visibility
        /// handlers and puts the middle pane in category or query mode. ControlChanged is
        /// subscribed last, so this first switch does not save LAST_STANDARD_KEY.
        /// </summary>
        protected void InitStdCat()
        {
            var repTable = (repTable.CatDataTable)this.cdrStdCats.Table;
            this.clvStdCats.HideColumns.AddRange(new string[] { repTable.aGUIDColumn.ColumnName,
                                                             repTable.catalogColumn.ColumnName,
                                                             repTable.normColumn.ColumnName,
                                                             repTable.BranchColumn.ColumnName,
                                                             repTable.DocCountColumn.ColumnName});

            this.StdCatRebind();

            this.cvStdCats.VisibleChanged += this.StdCat_VisibleChanged;
            this.cvStdCatBms.VisibleChanged += this.StdCat_VisibleChanged;
            this.clvStdCats.VisibleChanged += this.StdCat_VisibleChanged;
            this.vnStdCats.VisibleChanged += this.StdCat_VisibleChanged;
            this.swcStdQueryCatBuilder.VisibleChanged += this.swcStdQueryCatBuilder_VisibleChanged;

            if (swcStdCatQuery.SelectedControl == cvStdQueryCat)
            {
                this.SetStdQueryCat();
            }
            else
            {
                this.SetStdCat();
            }

            this.swcStdCatQuery.ControlChanged += this.swcStdCatQuery_ControlChanged;
        }

        /// <summary>
        /// Applies the current StdCatFilter to the category dictionary and triggers its reload.
        /// </summary>
        protected void StdCatRebind()
        {
            this.cdStdCats.Filter = this.StdCatFilter;
            this.cdStdCats.onFilterChanged();
        }

        /// <summary>
        /// A category ID that the dictionary does not contain becomes 0. Both category objects are
        /// reset and reloaded only when the ID differs or forceRebind is set, after a full garbage
        /// collection that waits for pending finalizers.
        /// </summary>
        protected virtual void OnCategorySelected(int catID, int[] catIDs, bool forceRebind = false)
        {
            if (!cdStdCats.Contains(catID))
                catID = 0;

            if (catID != this.cStdCat.ID | forceRebind)
            {
                this.cStdCat.Reset();
                this.cMultiCat.Reset();
                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();
                // With catID 0 both category objects stay empty, so OnCategoryChanged builds no
                // terms and the part list empties.
                if (catID > 0)
                {
                    this.cStdCat.DB_Load_Cat(catID);
                    this.cMultiCat.DB_Load_Cats(catIDs);
                }
                this.OnCategoryChanged();
            }

            // Unless query results are showing, the part pane opens for a real category and
            // collapses for 0. Example: an unknown ID 57 becomes 0 and the left pane fills the
            // width.
            if (!this.dlvStdRes.Visible)
            {
                SetVPMContainerExpanded(catID > 0);
            }
        }

        /// <summary>
        /// Builds one term per selected category: ID_CAT equal to the category ID, plus the
        /// priority clause. Example: categories 12 and 15 give two terms. It then rebinds the parts
        /// and selects the first document.
        /// </summary>
        protected virtual void OnCategoryChanged()
        {
            this.dtStdPart = cMultiCat.Categories.Select(cat =>
            {
                var term = new DocDNFTerm();
                term.AddDocClause(DOCATTRIB.ID_CAT, Comparation.C_EQUAL, cat.ID);
                term.Add(this.fcPriority);
                return term;
            }).ToArray();
            // Keeps the category list view on the same category as cStdCat.
            this.clvStdCats.SelectedID = this.cStdCat.ID;

            this.StdPartRebind();
            this.dlvStdParts.TrySelectFirstDocument();
        }

        protected void SetStdCat()
        {
            // The split is set before the part pane is switched in: a pane switched in and then collapsed at once
            // stayed blank (under Mono) when a category was expanded into it on the same call.
            SetVPMContainerExpanded(this.cStdCat.ID > 0);
            // The part container becomes the active document viewer's parent only if it actually
            // turned visible; the list, not the characteristics view, is made active.
            this.swcStdPartRes.SelectedControl = this.ccStdPartVPM;

            if (this.ccStdPartVPM.Visible)
            {
                SetActiveDocViewer(dlvStdParts);
                if (forceDocSelect) this.OnDocumentSelected();
            }
        }

        /// <summary>
        /// Switches the middle pane to the paged results with dlvStdRes as the active viewer; the
        /// part area is always expanded in this mode.
        /// </summary>
        protected void SetStdQueryCat()
        {
            this.swcStdPartRes.SelectedControl = this.ccStdQueryRes;
            SetVPMContainerExpanded(true);

            if (this.ccStdQueryRes.Visible)
            {
                SetActiveDocViewer(dlvStdRes);
                if (forceDocSelect) this.OnDocumentSelected();
            }
        }

        /// <summary>
        /// Acts only while the standard tab is visible. Expanded restores the remembered left
        /// width. Collapsed widens the left pane to the full width minus a scaled offset, for
        /// example 530 − 4 = 526 at ratio 1.
        /// </summary>
        protected void SetVPMContainerExpanded(bool expanded)
        {
            if (tpStd.Visible)
            {
                if (expanded)
                {
                    // The flag is set before Width changes, because the SizeChanged handler reads
                    // it and must not save a collapsed width as _lastSplitWidth.
                    _VPMControlCollapsed = false;
                    this.ccStdCatQuery.Width = _lastSplitWidth;
                }
                else
                {
                    _VPMControlCollapsed = true;
                    var coff = (int)Math.Round(4 * AlleVia.SMAP.Base.Utils.GetScreenRatioX2());
                    this.ccStdCatQuery.Width = this.spcStd.Width - coff;
                }
            }
        }

        /// <summary>
        /// While collapsed, any resize of the left pane is forced back to full width; otherwise the
        /// width is remembered for the next expansion.
        /// </summary>
        private void CcStdCatQuery_SizeChanged(object sender, EventArgs e)
        {
            if (this._VPMControlCollapsed)
            {
                var coff = (int)Math.Round(4 * AlleVia.SMAP.Base.Utils.GetScreenRatioX2());
                this.ccStdCatQuery.Width = this.spcStd.Width - coff;
            }
            else
            {
                this._lastSplitWidth = this.ccStdCatQuery.Width;
            }
        }

        /// <summary>
        /// Reads the last synchronization arguments before the reload, forces that category to
        /// reload, and moves every synchronized viewer back to it. A multi-selection shrinks to
        /// that single ID.
        /// </summary>
        protected void RefreshCategories()
        {
            var syncArgs = this.csStdCatSync.LastSynchroArgs;
            this.StdCatRebind();
            this.OnCategorySelected(syncArgs.CatID, new[] { syncArgs.CatID }, true);
            this.csStdCatSync.SynchronizeAll(syncArgs);
        }

        /// <summary>
        /// With the default EMPTY (0), no document is selected, because TrySelectDoc selects one
        /// only for IDs above 0 or ALONE.
        /// </summary>
        public void SelectCategory(Category cat, SelectIDEnum docAutoSelect = SelectIDEnum.EMPTY)
        {
            Category selCat = null;
            DBDocument selDoc = null;
            this.TrySelectDoc(cat.ID, (int)docAutoSelect, ref selCat, ref selDoc);
        }

        public CatDict Categories => this.cdStdCats;

        public event EventHandler ActiveCatViewerChanged;

        protected virtual void OnActiveCatViewerChanged(EventArgs e)
        {
            this.ValidateCommands();
            ActiveCatViewerChanged?.Invoke(this, e);
        }

        public I_CategoryViewer_NEW ActiveCatViewer
        {
            get { return this.actCatViewer; }
        }

        /// <summary>
        /// Moves the selection handlers and the source's data handlers to the new viewer, then
        /// reattaches the context menu and revalidates the commands.
        /// </summary>
        protected virtual void SetActiveCatViewer(I_CategoryViewer_NEW value)
        {
            if (value != this.actCatViewer)
            {
                this.ResetMenus();

                // ResetMenus must run before this point, because it detaches the menu from
                // whatever actCatViewer still holds.
                if (this.actCatViewer != null)
                {
                    this.actCatViewer.SelectedIDChanged -= this.actCatViewer_SelectedIDChanged;
                    this.actCatViewer.SelectedBranchVerChanged -= this.actCatViewer_SelectedBranchVerChanged;
                }
                this.actCatViewer = value;
                if (this.actCatViewer != null)
                {
                    this.actCatViewer.SelectedIDChanged += this.actCatViewer_SelectedIDChanged;
                    this.actCatViewer.SelectedBranchVerChanged += this.actCatViewer_SelectedBranchVerChanged;
                }

                if (value == null)
                {
                    if (this.actCatViewerSource != null)
                    {
                        this.actCatViewerSource.AfterReportDataChanged -= this.actCatViewerSource_AfterReportDataChanged;
                        this.actCatViewerSource.EndLoadData -= this.actCatViewerSource_EndLoadData;
                    }
                    this.actCatViewerSource = null;
                }
                else
                {
                    this.actCatViewerSource = value.DataSource;
                    if (this.actCatViewerSource != null)
                    {
                        this.actCatViewerSource.AfterReportDataChanged += this.actCatViewerSource_AfterReportDataChanged;
                        this.actCatViewerSource.EndLoadData += this.actCatViewerSource_EndLoadData;
                    }
                }

                this.SetMenus();
                this.OnActiveCatViewerChanged(new System.EventArgs());
            }
        }

        /// <summary>
        /// Any active category viewer except the bookmark viewer can add bookmarks.
        /// </summary>
        protected bool IsAddViewer()
        {
            return this.actCatViewer != null && !(this.actCatViewer == this.cvStdCatBms);
        }

        /// <summary>
        /// Passes every selected ID, so a multi-selection reaches cMultiCat.
        /// </summary>
        private void actCatViewer_SelectedIDChanged(object sender, EventArgs e)
        {
            this.OnCategorySelected(this.actCatViewer.SelectedID, this.actCatViewer.SelectedIDs);
        }

        private void actCatViewer_SelectedBranchVerChanged(object sender, EventArgs e)
        {
            this.ValidateCommands();
        }

        private void actCatViewerSource_AfterReportDataChanged(object sender, EventArgs e)
        {
            this.ValidateCommands();
        }

        private void actCatViewerSource_EndLoadData(object sender, EventArgs e)
        {
            this.ValidateCommands();
        }

        /// <summary>
        /// A category viewer that becomes visible puts the middle pane in category mode and becomes
        /// the active viewer. Controls that do not implement I_CategoryViewer_NEW are skipped
        /// through the caught cast exception. A hidden viewer is cleared only if it was the active
        /// one.
        /// </summary>
        private void StdCat_VisibleChanged(object sender, EventArgs e)
        {
            if (((Control)sender).Visible)
            {
                this.SetStdCat();
                try
                {
                    this.SetActiveCatViewer((I_CategoryViewer_NEW)sender);
                }
                catch (InvalidCastException)
                {
                }
            }
            else if (this.actCatViewer == sender)
            {
                this.SetActiveCatViewer(null);
            }
        }

        /// <summary>
        /// Showing the query container puts the middle pane in query result mode.
        /// </summary>
        private void swcStdQueryCatBuilder_VisibleChanged(object sender, EventArgs e)
        {
            if (((Control)sender).Visible)
            {
                this.SetStdQueryCat();
            }
        }

        #region Filter
        /// <summary>
        /// Builds a new filter on each read: the document filter as the only document term, the
        /// property filter (possibly null) and the GUID filter.
        /// </summary>
        public DBFilter StdCatFilter
        {
            get
            {
                var filter = new DBFilter()
                {
                    DocFilter =
                    {
                        this.DocumentFilter
                    },
                    ValFilter = this.PropertyFilter,
                };
                filter.DocGUIDFilter.SetGUIDSFrom(this.guidFilter);
                return filter;
            }
        }
        #endregion
        #endregion

        #region Standard - Category - Query
        private void cvStdQueryCat_AnyCheckedChanged(object sender, EventArgs e)
        {
            btnStdQeuryCatSubmit.Enabled = cvStdQueryCat.AnyNodeChecked;
        }

        /// <summary>
        /// Rebinds the query report over the checked category IDs, which the designer set as its
        /// data source, then switches to the builder. On failure the view stays on the category
        /// tree.
        /// </summary>
        private void btnStdQeuryCatSubmit_Click(object sender, EventArgs e)
        {
            try
            {
                this.Cursor = Cursors.WaitCursor;
                this.qbStdQueryBuilder.qrReport.Rebind();
                this.swcStdQueryCatBuilder.SelectedControl = this.qbStdQueryBuilder;
            }

            catch (Exception)
            {
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }
        #endregion

        #region Standard - Category - Query - PartFinder
        /// <summary>
        /// Stores the builder's property term, hides the left pane so the results get the full
        /// width, and reloads the first page of results.
        /// </summary>
        private void qbStdQueryBuilder_FilterChanged(object sender, EventArgs e)
        {
            this.ftStdQuery = this.qbStdQueryBuilder.PropertyTerm;
            this.ccStdCatQuery.Visible = false;

            this.StdQueryRebind();
        }
        #endregion

        #region Standard - Category - Catalog Search

        /// <summary>
        /// Saves only the three plain category viewers as the last standard view, so the fallback
        /// in TrySelectDoc, TrySelectStd and ResetStdPage always opens a viewer that can show a
        /// category. The selected control's help is copied to the tab.
        /// </summary>
        private void swcStdCatQuery_ControlChanged(object sender, EventArgs e)
        {
            if (this.swcStdCatQuery.SelectedControlName == this.cvStdCats.Name || this.swcStdCatQuery.SelectedControlName == this.clvStdCats.Name ||
                this.swcStdCatQuery.SelectedControlName == this.vnStdCats.Name)
            {
                writeReg(LAST_STANDARD_KEY, this.swcStdCatQuery.SelectedControlName);
            }

            AlleVia.SMAP.Base.Controls.Utils.CopyHelp(this.swcStdCatQuery.SelectedControl, this.tpStd.AttachedControl, this.hpPF);
        }
        /// <summary>
        /// Bookmarks the branch of the current branch version, and only from a viewer other than
        /// the bookmark viewer.
        /// </summary>
        public void AddCatBookmark()
        {
            if (!this.IsAddViewer()) return;

            var branch = this.actCatViewer.SelectedBranchVer.Branch;
            ((catBookmark)this.cvStdCatBms).AddBookmark(branch);
        }

        /// <summary>
        /// Acts only in the bookmark viewer. It takes the top branch of the selected node and
        /// clears the selection before removing that branch.
        /// </summary>
        public void RemoveCatBookmark()
        {
            if (this.actCatViewer != this.cvStdCatBms)
            {
                return;
            }

            var branch = this.cvStdCatBms.SelectedNode.TopBranch;
            this.cvStdCatBms.SelectedNode = null;
            this.cvStdCatBms.RemoveBookmark(branch);
        }

        public bool CanBookmarkCat()
        {
            return this.IsAddViewer() && this.cvStdCatBms.CanBookmark(this.actCatViewer.SelectedBranchVer.Branch);
        }

        /// <summary>
        /// In the bookmark viewer the selected branch must not be empty; elsewhere the branch must
        /// be one that can be bookmarked. The license must allow bookmarks in both cases, and the
        /// filter must not be User only.
        /// </summary>
        public bool AllowCatBookmark()
        {
            bool ret = false;
            if (this.actCatViewer == this.cvStdCatBms)
            {
                ret = !string.IsNullOrEmpty(this.actCatViewer.SelectedBranchVer.Branch);
            }
            else
            {
                ret = this.CanBookmarkCat();
            }
            return ret && LicMode.allowBookmarks() && this.StandardUserFilter != StandardUserEnum.User;
        }
        #endregion

        #region Standard - Parts
        internal NewVPM VPMStdPartsControl => this.vpmStdParts;

        /// <summary>
        /// Binds the pager buttons and the priority combos and names the history and query files.
        /// InitPriority must have run, since fcPriority is added to dtStdQuery here.
        /// </summary>
        protected void InitStdPart()
        {
            this.pbStdQueryBtns.DataSource = this.pgStdQueryRes;

            this.pcStdPriority = this.sbStdPartVPMBtns.pcPriority;
            this.pcStdPriority.PriorityChanged += this.PriorityChanged;

            this.pcStdQueryPriority = this.qbStdQueryBuilder.pcPriority;

            this.qbStdQueryBuilder.epgTerm.HistoryFileName = "StdQuery.hst";
            this.qbStdQueryBuilder.qrReport.SourceFileName = "StdQuery.qry";

            this.dtStdQuery.Add(this.fcPriority);
        }

        /// <summary>
        /// Refreshes the column property filter, applies a new part filter to cMultiCat and reloads
        /// it, and passes the category to the button bar. Exceptions are ignored; the cursor is
        /// always restored.
        /// </summary>
        protected void StdPartRebind()
        {
            try
            {
                this.Cursor = Cursors.WaitCursor;
                this.dgrStdCat.RefreshPropStorageFilter();

                this.cMultiCat.Filter = this.GetStdPartFilter();
                this.cMultiCat.onFilterChanged();

                this.sbStdPartVPMBtns.Category = this.cStdCat;
            }
            catch (Exception)
            {
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Reads the page size from the options on each call, then applies StdQueryFilter to the
        /// pager and reloads it.
        /// </summary>
        public void StdQueryRebind()
        {
            try
            {
                this.Cursor = Cursors.WaitCursor;
                if (this.PFCoreOptions != null)
                {
                    this.pgStdQueryRes.DocPerPage = this.PFCoreOptions.DocPerPage;
                }
                this.pgStdQueryRes.Filter = this.StdQueryFilter;
                this.pgStdQueryRes.onFilterChanged();
            }
            catch (Exception)
            {
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

        private void vpmStdParts_SelectionChanging(object sender, EventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;
        }

        private void vpmStdParts_selectionChanged(object sender, EventArgs e)
        {
            this.Cursor = Cursors.Default;
        }

        /// <summary>
        /// When dlvStdParts is the active viewer, its own selection change then reaches
        /// OnDocumentSelected.
        /// </summary>
        private void vpmStdParts_SelectedIDChanged(object sender, EventArgs e)
        {
            this.dlvStdParts.SelectedID = this.vpmStdParts.SelectedID;
        }

        /// <summary>
        /// The pager buttons ask for a reload, for example after the page size option changed.
        /// </summary>
        private void pbStdQueryBtns_RefreshRequested(object sender, EventArgs e)
        {
            this.StdQueryRebind();
        }

        public DBFilter GetStdPartFilter()
        {
            return this.GetStdPartFilter(this.cMultiCat);
        }

        /// <summary>
        /// Joins each category term with DocumentFilter and narrows the property filter to the
        /// categories of cat. Example: categories 12 and 15 give two document terms, each also
        /// carrying the DocumentFilter clauses.
        /// </summary>
        public DBFilter GetStdPartFilter(I_CategoryBase cat)
        {
            var filter = new DBFilter();

            foreach (var term in this.dtStdPart)
            {
                filter.DocFilter.Add(DocDNFTerm.Join(term, this.DocumentFilter));
            }

            if ((this.PropertyFilter != null))
            {
                filter.ValFilter = this.PropertyFilter.GetFilterForCats(cat.Categories);
            }

            filter.DocGUIDFilter.SetGUIDSFrom(this.guidFilter);

            return filter;
        }

        /// <summary>
        /// A single document term of priority plus DocumentFilter, the builder's value term, and
        /// the full property filter, which is not narrowed to categories.
        /// </summary>
        public DBFilter StdQueryFilter
        {
            get
            {
                var filter = new DBFilter();
                filter.DocFilter.Add(DocDNFTerm.Join(this.dtStdQuery, this.DocumentFilter));
                filter.SimpleValTerm = this.ftStdQuery;
                filter.ValFilter = this.PropertyFilter;

                return filter;
            }
        }
        #endregion

        #region Document - Bookmarks
        /// <summary>
        /// A bookmark file that fails to load is added to ErrConfigFileList.
        /// </summary>
        protected void InitDocBookmarks()
        {
            this.baDocBmk.LoadFile(this.ErrConfigFileList);

            this.dlvBookmarks.VisibleChanged += this.dlvBookmarks_VisibleChanged;
        }

        /// <summary>
        /// Clones the document filter so the added clause leaves DocumentFilter unchanged. In
        /// Standard-only mode, documents with ID_CAT 0 are excluded, and the bookmarks then reload
        /// from the database.
        /// </summary>
        protected void DocBookmarkRebind()
        {
            this.baDocBmk.DocTerm = (DocDNFTerm)this.docTerm.Clone();

            if (this.StandardUserFilter == StandardUserEnum.Standard)
            {
                this.baDocBmk.DocTerm.AddDocClause(DOCATTRIB.ID_CAT, Comparation.C_UNEQUAL, 0);
            }
            this.baDocBmk.GUIDArray = this.guidFilter;
            this.baDocBmk.DB_Load();
        }

        public void AddDocBookmarks(DBDocArray docs)
        {
            this.baDocBmk.AddBookmarks(docs);
        }

        public void AddDocBookmarks(DBDocument[] docs)
        {
            this.baDocBmk.AddBookmarks(docs);
        }

        public void AddDocBookmark(DBDocument doc)
        {
            this.AddDocBookmarks(new[] { doc });
        }

        public void AddDocBookmark()
        {
            this.AddDocBookmark(this.Document);
        }

        public void RemoveDocBookmarks(int[] docIDs)
        {
            this.baDocBmk.RemoveBookmarks(docIDs);
        }

        /// <summary>
        /// Removes the bookmarks of every row selected in dlvBookmarks.
        /// </summary>
        public void RemoveDocBookmarks()
        {
            this.RemoveDocBookmarks(this.dlvBookmarks.SelectedIDs);
        }

        /// <summary>
        /// A document can be bookmarked when it is loaded (ID above 0) and not yet in the bookmark
        /// array; null or unsaved documents give false.
        /// </summary>
        public bool CanDocBookmark(DBDocument doc)
        {
            if (doc == null || doc.ID <= 0) return false;

            return this.baDocBmk[doc.ID] == null;
        }

        public bool CanDocBookmark()
        {
            return this.CanDocBookmark(this.doc);
        }

        public bool AllowDocBookmark()
        {
            return this.AllowDocBookmark(this.actDocViewer);
        }

        /// <summary>
        /// In the bookmark list, any selected row allows the commands; in other viewers, the
        /// current document must be one that can be bookmarked.
        /// </summary>
        protected bool AllowDocBookmark(I_DocumentListViewer view)
        {
            return System.Convert.ToBoolean(view == this.dlvBookmarks ? this.actDocViewer.SelectedIDs.Length != 0 : this.CanDocBookmark());
        }

        /// <summary>
        /// Showing the bookmark list makes it the active document viewer, widens the left pane that
        /// holds it, and selects its current row.
        /// </summary>
        private void dlvBookmarks_VisibleChanged(object sender, EventArgs e)
        {
            if (this.dlvBookmarks.Visible)
            {
                this.SetActiveDocViewer(this.dlvBookmarks);
                this.swcStdPartRes.SelectedControl = this.dlvBookmarks;

                this.SetVPMContainerExpanded(false);

                this.OnDocumentSelected();
            }
        }
        #endregion

        #region License
        /// <summary>Kompononentenlizenz bzw. Programm-Gültigkeitsschlüssel</summary>
        public static LicenseClient License
        {
            get
            {
                return lic;
            }
            // Assigning a license also turns on DBCache.UseDB and chooses the static mode: PFSmode
            // for a server license, PFSmode or PFRTmode for a catalog license depending on
            // branding, and PFRTviewMode otherwise.
            set
            {
                lic = value;
                DBCache.UseDB = true;
                if (value.Product == LIC_PRODUCTS.SERVER)
                {
                    mLicMode = new PFSmode();
                }
                else if (HasCatalogLic(value))
                {
                    if (Branding.BrandingType == BRANDING_TYPE.SMAP)
                    {
                        mLicMode = new PFSmode();
                    }
                    else
                    {
                        mLicMode = new PFRTmode();
                    }
                }
                else
                {
                    mLicMode = new PFRTviewMode();
                }
            }
        }

        /// <summary>
        /// True when any catalog license product is found in the sorted list; BinarySearch returns
        /// a negative index for values not found.
        /// </summary>
        public static bool HasCatalogLic(LicenseClient lic)
        {
            foreach (var lic2 in lic.CatLicInfo())
            {
                if (Array.BinarySearch(availProdsSort, lic2) >= 0)
                {
                    return true;
                }
            }
            return false;
        }

        protected static LIC_PRODUCTS[] GetAvailProdSort()
        {
            LIC_PRODUCTS[] avail = new LicenseClient(false).GetAllAvailableProducts(true);
            Array.Sort(avail);
            return avail;
        }

        public static PFmode LicMode => mLicMode;
        #endregion

        #region Priority
        /// <summary>Setzt die Filter neu.</summary>
        protected void InitPriority()
        {
            // Limits parts to a priority less than or equal to the combo's default value until
            // Priority is set.
            this.fcPriority = new DocClause(DOCATTRIB.PRIORITY, Comparation.C_LESS_OR_EQUAL, PriorityCombo.DefaultValue);
        }

        /// <summary>
        /// Converts the clause value; the setter acts only on a change, updates the clause and
        /// re-runs both category filters. Example: 3 limits the parts to PRIORITY ≤ 3.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int Priority
        {
            get { return System.Convert.ToInt32(this.fcPriority.Value); }
            set
            {
                if (value != System.Convert.ToInt32(this.fcPriority.Value))
                {
                    this.fcPriority.Value = value;
                    this.cStdCat.onFilterChanged();
                    this.cMultiCat.onFilterChanged();
                }
            }
        }

        private void PriorityChanged(object sender, EventArgs e)
        {
            this.Priority = ((PriorityCombo)sender).Priority;
        }

        #endregion

        #region Standard User Filter
        public event EventHandler StandardUserFilterChanged;

        /// <summary>
        /// A change rebuilds the tabs, reloads the bookmarks, revalidates the commands and raises
        /// StandardUserFilterChanged. Example: User is 2, and 2 &amp; 1 is 0, so the standard tab
        /// is removed.
        /// </summary>
        [DefaultValue(StandardUserEnum.Both)]
        public StandardUserEnum StandardUserFilter
        {
            get { return this.mStdUser; }
            set
            {
                if (this.mStdUser != value)
                {
                    this.mStdUser = value;

                    this.ResetTabPages();
                    this.DocBookmarkRebind();
                    this.ValidateCommands();

                    StandardUserFilterChanged?.Invoke(this, new EventArgs());
                }
            }
        }
        #endregion

        #region Filter
        [DefaultValue(null)]
        public DocDNFTerm DocumentFilter
        {
            // The setter replaces null with an empty term, so docTerm is never null for Clone and
            // Join.
            get { return this.docTerm; }
            set
            {
                if (value == null)
                {
                    this.docTerm = new DocDNFTerm();
                } else
                {
                    this.docTerm = value;
                }
                this.OnFilterChanged();
            }
        }

        [DefaultValue(null)]
        public DNFFilter PropertyFilter
        {
            get { return this.propFilter; }
            // Every assignment, even of the same value, triggers OnFilterChanged.
            set
            {
                this.propFilter = value;
                this.OnFilterChanged();
            }
        }

        [DefaultValue(null)]
        public string[] DocGUIDFilter
        {
            get { return this.guidFilter; }
            set
            {
                this.guidFilter = value;
                this.OnFilterChanged();
            }
        }

        /// <summary>
        /// Between BeginInit and EndInit the change is only recorded; otherwise categories, parts
        /// and bookmarks reload. Outside init, the assignment resets isFilterChanged to false.
        /// </summary>
        protected void OnFilterChanged()
        {
            this.isFilterChanged = this.isInit;
            if (this.isInit) return;

            this.RefreshCategories();

            this.DocBookmarkRebind();
        }
        #endregion

        #region Document
        public event DBDocument.DocumentCancelEventHandler BeforeDocumentSelected;
        public event EventHandler DocumentSelected;
        public event EventHandler DocumentChanged;
        public event EventHandler AfterDocumentSelected;

        protected void InitDocument()
        {
            this.dcpPart.Rebind(true);
        }

        public DBDocument Document
        {
            get { return this.doc; }
        }

        /// <summary>
        /// Each read creates a new Category and loads it from the database when the document has a
        /// category ID; otherwise the category stays empty.
        /// </summary>
        public Document.Category DocumentCategory
        {
            get
            {
                var cat = new Document.Category();
                if (this.Document.ID_Cat > 0)
                {
                    cat.DB_Load_Cat(this.Document.ID_Cat);
                }
                return cat;
            }
        }

        /// <summary>
        /// Ignores null. If the document has a reregistered current counterpart with ID above 0,
        /// that counterpart is read fully and selected instead. A cancel from
        /// BeforeDocumentSelected stops everything before any state changes.
        /// </summary>
        protected void OnDocumentSelected(DBDocument doc)
        {
            if (doc == null) return;

            DBDocument regDoc = doc.ReregActDoc;
            bool needReread = regDoc.ID > 0;
            if (needReread)
            {
                regDoc.DB_ReadAll();
                doc = regDoc;
            }

            var e = new DBDocument.DocumentCancelEventArgs(doc);
            BeforeDocumentSelected?.Invoke(this, e);
            if (e.Cancel) return;
            this.isRereg = needReread;
            this.ptPart.PreviewControl.IsRereg = isRereg;

            // The document counts as changed when its ID or its project ID differs. Example: ID 42
            // with project 3, then 42 with project 5, is a change.
            var docChanged = this.doc.ID != doc.ID || this.doc.Properties.ID_Prj != doc.Properties.ID_Prj;

            DBDocument oldDoc = this.doc;
            // doc is replaced before ValidateCommands so the commands see the new document.
            this.doc = doc;

            this.ValidateCommands();

            DocumentSelected?.Invoke(this, new EventArgs());
            // The pane update runs only on a real change; its exceptions are ignored, while the
            // three selection events are still raised.
            if (docChanged)
            {
                try
                {
                    this.Cursor = Cursors.WaitCursor;
                    this.OnDocumentChanged(new DBDocument.DocumentEventArgs(oldDoc));
                }
                catch (Exception)
                {
                } finally
                {
                    this.Cursor = Cursors.Default;
                }
            }

            AfterDocumentSelected?.Invoke(this, new DBDocument.DocumentEventArgs(doc));
        }

        /// <summary>
        /// e carries the previous document, or the current one when called from DataChange; empty
        /// arguments give docID -1. DataChange is detached during the update, so changes made here
        /// do not re-enter through doc_DataChange.
        /// </summary>
        protected virtual void OnDocumentChanged(DBDocument.DocumentEventArgs e)
        {
            var docID = 0;
            if (e.Document == null)
            {
                docID = -1;
            }
            else
            {
                docID = e.Document.ID;
            }
            this.doc.DataChange -= this.doc_DataChange;

            this.ptPart.Document = doc;

            // The preview gets the document first, because the DXF label reads ptPart.HasDXF.
            this.dcpPart.ShowDxfLabel = this.ptPart.HasDXF;
            this.dcpPart.Document = doc;

            this.dcpPart.CADOccurrence = null;
            this.ValidateCommands();

            // Only documents that have a category are remembered for Init_SelectLastStandard.
            if (doc.ID_Cat > 0)
            {
                writeReg(LAST_STDDOC_KEY, doc.FilePath);
            }

            DocumentChanged?.Invoke(this, e);

            // true rebuilds the property pane for a different document. Example: 42 → 57 gives
            // true, a DataChange on 57 gives false, and after RefreshDB it is true unless the new
            // ID is -1.
            this.dcpPart.Rebind(doc.ID != docID);

            this.doc.DataChange += this.doc_DataChange;
        }

        /// <summary>
        /// Runs the update with the same document as old and new, so the property pane refreshes
        /// without treating it as a new document.
        /// </summary>
        private void doc_DataChange(object sender, EventArgs e)
        {
            this.OnDocumentChanged(new DBDocument.DocumentEventArgs(this.doc));
        }

        /// <summary>
        /// If the selected document was deleted from the database, the selection falls back to an
        /// empty document.
        /// </summary>
        private void DBDoc_DocumentRemoved(int id_doc)
        {
            if (id_doc == this.doc.ID)
            {
                this.OnDocumentSelected(new DBDocument());
            }
        }

        #region Document - Properties
        [DefaultValue(true)]
        public bool PreviewVisible
        {
            get { return this.ptPart.Visible; }
            set { this.ptPart.Visible = value; }
        }

        [DefaultValue(true)]
        public bool PropertiesVisible
        {
            get { return this.dcpPart.Visible; }
            set { this.dcpPart.Visible = value; }
        }

        public event EventHandler PreviewVisibleChanged;

        private void ptPart_VisibleChanged(object sender, EventArgs e)
        {
            PreviewVisibleChanged?.Invoke(this, new EventArgs());
        }

        public event EventHandler PropertiesVisibleChanged;

        private void dcpPart_VisibleChanged(object sender, EventArgs e)
        {
            PropertiesVisibleChanged?.Invoke(this, new EventArgs());
        }

        public event EventHandler VCharSelectionChanged;

        /// <summary>
        /// Forwards the original sender and arguments unchanged.
        /// </summary>
        private void dcpPart_VCharSelectionChanged(object sender, EventArgs e)
        {
            VCharSelectionChanged?.Invoke(sender, e);
        }

        /// <summary>
        /// Zeigt die virtuellen Merkmale des übergebenen Dokuments.
        /// </summary>
        /// <param name="doc">Anzuzeigendes Dokument.</param>
        public void ShowVariantProps(DBDocument doc)
        {
            dcpPart.Document = doc;
        }

        /// <summary>
        /// Zeigt die virtuellen Merkmale der übergebenen Occurrence.
        /// </summary>
        /// <param name="occ">Anzuzeigende Occurrence.</param>
        public void ShowOccurrenceProps(CADOccurrence occ)
        {
            dcpPart.CADOccurrence = occ;
        }

        /// <summary>
        /// Schreibt die angezeigten virtuellen Merkmale in die übergebene Occurrence.
        /// </summary>
        /// <param name="occ">Occurrence, in die die virtuellen Merkmale geschrieben werden.</param>
        public void WriteOccurrenceProps(CADOccurrence occ)
        {
            // The occurrence's characteristics are always cleared first, so it ends up empty when
            // the pane shows none.
            if (occ == null) return;

            occ.VirtualCharacteristics.DeleteAllCharacteristics();

            var vpm = this.dcpPart.vpmVChars;
            if (!vpm.HasVChar) return;

            // Kategoriemerkmale schreiben
            foreach (Language lang in vpm.CategoryContainer.GetLanguages())
            {
                // The selected value index is looked up by position i alone, so entry i in every
                // language list uses the same index. Example: index 1 in ["M6","M8"] writes "M8".
                var list = vpm.CategoryContainer.GetVirtualCharsByLang(lang);
                for (int i = 0; i <= list.Count - 1; ++i)
                {
                    int selInd = this.dcpPart.vpmVChars.GetCategoryVCharSelectedIndex(i);
                    if (selInd >= 0)
                    {
                        occ.VirtualCharacteristics.PutCharacteristic(list[i].Name, list[i].Values[selInd], lang);
                    }
                }
            }

            // Teilemerkmale schreiben
            foreach (Language lang in vpm.PartContainer.GetLanguages())
            {
                var list = vpm.PartContainer.GetVirtualCharsByLang(lang);
                for (int i = 0; i <= list.Count - 1; ++i)
                {
                    int selInd = this.dcpPart.vpmVChars.GetPartVCharSelectedIndex(i);
                    if (selInd >= 0)
                    {
                        occ.VirtualCharacteristics.PutCharacteristic(list[i].Name, list[i].Values[selInd], lang);
                    }
                }
            }

            // DefaultLanguage schreiben
            Language lng = vpm.CategoryContainer.GetDefaultLanguage();
            // The default language is the category's, else the part's, else the local user
            // interface language.
            if (lng == Language.Default)
            {
                lng = vpm.PartContainer.GetDefaultLanguage();
            }
            if (lng == Language.Default)
            {
                lng = LocalLRS.Lang;
            }
            occ.VirtualCharacteristics.DefaultLanguage = lng;
        }

        /// <summary>
        /// Gibt die ausgewählten virtuellen Merkmale als Liste zurück.
        /// </summary>
        /// <returns>Liste der ausgewählten virtuellen Merkmale.</returns>
        public List<VirtualCharacteristic> GetSelectedVChars()
        {
            // Walks the same lists as WriteOccurrenceProps and returns one entry per language and
            // selected characteristic, each holding one value; without characteristics the list is
            // empty.
            var list = new List<VirtualCharacteristic>();

            var vpm = this.dcpPart.vpmVChars;
            if (!vpm.HasVChar) return list;

            VirtualCharacteristic vchar = null;

            // Kategoriemerkmale schreiben
            foreach (Language lang in vpm.CategoryContainer.GetLanguages())
            {
                var vchars = vpm.CategoryContainer.GetVirtualCharsByLang(lang);
                for (int i = 0; i <= vchars.Count - 1; ++i)
                {
                    int selInd = this.dcpPart.vpmVChars.GetCategoryVCharSelectedIndex(i);
                    if (selInd >= 0)
                    {
                        vchar = new VirtualCharacteristic()
                        {
                            Name = vchars[i].Name
                        };
                        vchar.Values.Add(vchars[i].Values[selInd]);
                        vchar.Language = lang;

                        list.Add(vchar);
                    }
                }
            }

            // Teilemerkmale schreiben
            foreach (Language lang in vpm.PartContainer.GetLanguages())
            {
                var vchars = vpm.PartContainer.GetVirtualCharsByLang(lang);
                for (int i = 0; i <= vchars.Count - 1; ++i)
                {
                    int selInd = this.dcpPart.vpmVChars.GetPartVCharSelectedIndex(i);
                    if (selInd >= 0)
                    {
                        vchar = new VirtualCharacteristic()
                        {
                            Name = vchars[i].Name
                        };
                        vchar.Values.Add(vchars[i].Values[selInd]);
                        vchar.Language = lang;
                        list.Add(vchar);
                    }
                }
            }


            return list;
        }
        #endregion

        /// <summary>
        /// Sucht das zu <paramref name="doc"/> gehörige "aktuellste" Dokument in der DB
        /// </summary>
        /// <param name="doc">StdDocument, für dessen PartNo in der DB als "Aktuellstes" Dokument gesucht wird</param>
        /// <returns>Das aktuellste Dokument zur angegebenen PartNo, sonst null</returns>
        public static DBDocument FindDocument(StdDocument doc)
        {
            // Looks first for the exact GUID and version, then for the highest version of that
            // GUID. Example: if version 3 is gone and version 5 exists, version 5 is returned.
            // Null is returned when nothing is found or the document has no category.
            if (doc is null)
            {
                return null;
            }

            int id = DBDoc.Get_DocID_By_GUIDVer(doc.GUIDVer);

            if (id <= 0)
            {
                id = DBDoc.Get_DocID_By_GUID_Highest_Ver(doc.GUIDVer.GUID);
            }
            if (id <= 0)
            {
                return null;
            }

            var loadDoc = new DBDocument();
            DBDoc.GetDoc(id, loadDoc);

            if (loadDoc.ID_Cat <= 0)
            {
                return null;
            }
            return loadDoc;
        }

        /// <summary>
        /// Selects the document's category, then the document itself.
        /// </summary>
        public void SelectDocument(DBDocument doc)
        {
            Category selCat = null;
            DBDocument selDoc = null;
            this.TrySelectDoc(doc.ID_Cat, doc.ID, ref selCat, ref selDoc);
        }

        /// <summary>
        /// Wählt das angegebene Dokument aus
        /// </summary>
        /// <param name="catAutoSelect">-3: Wenn nur der Inhalt eines Elements angezeigt wird, diesen anzeigen. Sonst: Nichts auswählen.</param>
        /// <param name="docAutoSelect">-3: Wählt das erste Variantendokument aus, falls es nicht mehrere Varianten gibt.</param>
        /// <returns>Ausgewähltes Dokument</returns>
        public DBDocument TrySelectDocument(SelectIDEnum catAutoSelect = SelectIDEnum.EMPTY, SelectIDEnum docAutoSelect = SelectIDEnum.EMPTY)
        {
            // Returns the document that was selected, or null when nothing was.
            Category selCat = null;
            DBDocument selDoc = null;
            this.TrySelectDoc((int)catAutoSelect, (int)docAutoSelect, ref selCat, ref selDoc);
            return selDoc;
        }

        /// <summary>
        /// Checks whether the current document still passes the filters by loading only its ID;
        /// with no match the selection is cleared. The document terms come from dtStdPart of the
        /// selected categories, while DocumentCategory only narrows the property filter.
        /// </summary>
        public void EvalDocByFilter()
        {
            if (doc.ID_Cat <= 0) return;
            // The check against the filter runs only when the license allows queries.
            if (!LicMode.allowQuery()) return;
            MultiDocArray docs = new MultiDocArray();
            DBFilter filter = this.GetStdPartFilter(this.DocumentCategory);
            foreach (DocDNFTerm term in filter.DocFilter)
            {
                term.AddDocClause(DOCATTRIB.ID, Comparation.C_EQUAL, doc.ID);
            }
            docs.Filter = filter;
            docs.onFilterChanged();

            if (docs.Count == 0)
            {
                this.OnDocumentSelected(new DBDocument());
            }
        }

        public void ShowDocRelatedSMAPProjects()
        {
        }
        #endregion

        #region Document - Viewer
        public event EventHandler ActiveDocViewerChanged;

        protected virtual void OnActiveDocViewerChanged(EventArgs e)
        {
            this.ValidateCommands();
            ActiveDocViewerChanged?.Invoke(this, e);
        }

        public I_DocumentListViewer ActiveDocViewer
        {
            get { return this.actDocViewer; }
        }

        /// <summary>
        /// Moves the selection, data and double-click handlers from the old viewer to the new one.
        /// value must not be null, because its DataSource is read without a check.
        /// </summary>
        protected virtual void SetActiveDocViewer(I_DocumentListViewer value)
        {
            if (value != this.actDocViewer)
            {
                this.ResetMenus();

                if (this.actDocViewer != null)
                {
                    this.actDocViewer.SelectedIDChanged -= this.actDocViewer_SelectedIDChanged;
                }
                this.actDocViewer = value;
                if (this.actDocViewer != null)
                {
                    this.actDocViewer.SelectedIDChanged += this.actDocViewer_SelectedIDChanged;
                }

                if (this.actDocViewerSource != null)
                {
                    this.actDocViewerSource.AfterReportDataChanged -= this.actDocViewerSource_AfterReportDataChanged;
                    this.actDocViewerSource.EndLoadData -= this.actDocViewerSource_EndLoadData;
                }
                this.actDocViewerSource = this.actDocViewer.DataSource;
                if (this.actDocViewerSource != null)
                {
                    this.actDocViewerSource.AfterReportDataChanged += this.actDocViewerSource_AfterReportDataChanged;
                    this.actDocViewerSource.EndLoadData += this.actDocViewerSource_EndLoadData;
                }

                if (this.actDocListView != null)
                {
                    this.actDocListView.SelectedDoubleClick -= this.actDocListView_SelectedDoubleClick;
                }
                if (typeof(DocumentListView).IsInstanceOfType(value))
                {
                    this.actDocListView = (DocumentListView)value;
                    if (this.actDocListView != null)
                    {
                        this.actDocListView.SelectedDoubleClick += this.actDocListView_SelectedDoubleClick;
                    }
                } else
                {
                    this.actDocListView = null;
                }

                this.SetMenus();
                this.OnActiveDocViewerChanged(new EventArgs());
            }
        }

        /// <summary>
        /// Shows the active viewer's documents modally in the saved preview style.
        /// </summary>
        public void ShowQuickView()
        {
            this.qvf.DocumentListView = this.ActiveDocViewer;
            this.qvf.PreviewStyle = this._PreviewStyle;
            this.qvf.ShowDialog(this.myForm);
        }

        /// <summary>
        /// Quick view is off for dlvStdParts, off when the preview style is NONE, and off for an
        /// empty viewer; ValidateCommands checks actDocViewer for null first.
        /// </summary>
        public bool AllowQuickView => (this.ActiveDocViewer != this.dlvStdParts) && (this._PreviewStyle != Preview.StyleEnum.NONE) && this.ActiveDocViewer.GetCount() > 0;

        /// <summary>
        /// Looks up the document by the viewer's selected ID in its data source; no viewer or an ID
        /// of 0 or less does nothing.
        /// </summary>
        protected void OnDocumentSelected()
        {
            if (this.actDocViewer != null
                && this.actDocViewer.SelectedID > 0)
            {
                this.OnDocumentSelected((DBDocument)((I_DocEnumerable)this.actDocViewer.DataSource.DataSource)[this.actDocViewer.SelectedID]);
            }
        }

        public event EventHandler DocumentActionRequest;

        private void actDocViewer_SelectedIDChanged(object sender, EventArgs e)
        {
            this.OnDocumentSelected();
        }

        private void actDocViewerSource_AfterReportDataChanged(object sender, EventArgs e)
        {
            this.ValidateCommands();
        }

        private void actDocViewerSource_EndLoadData(object sender, EventArgs e)
        {
            this.ValidateCommands();
        }

        /// <summary>
        /// Forwards the list's double-click with the list as the sender.
        /// </summary>
        private void actDocListView_SelectedDoubleClick(object sender, EventArgs e)
        {
            DocumentActionRequest?.Invoke(sender, e);
        }
        #endregion

        #region Document - Properties To View
        protected const string LAST_STANDARD_KEY = "LastStandard";

        /// <summary>
        /// Loads both property storages, adding failed files to ErrConfigFileList, and creates the
        /// two dialogs that edit them.
        /// </summary>
        protected void InitPropsToView()
        {
            this.psColumnStorage.Load(this.ErrConfigFileList);
            this.psRowStorage.Load(this.ErrConfigFileList);

            this.ptvColForm = new PropsToView("PartFinder", "Ribbonbar.htm")
            {
                PropertyStorage = this.psColumnStorage
            };

            this.ptvRowForm = new PropsToView("PartFinder", "Ribbonbar.htm")
            {
                PropertyStorage = this.psRowStorage
            };
        }

        /// <summary>
        /// The dialog title is the form button's text with the "&amp;" mnemonic marker removed, for
        /// example "&amp;Columns" becomes "Columns"; myForm must be a PFForm.
        /// </summary>
        public void EditPropsToViewCol()
        {
            if (this.psColumnStorage.AllowChangePropsToView)
            {
                this.ptvColForm.Text = (this.myForm as PFForm).btnDocPropsToViewCol.Text.Replace("&", "");
                this.ptvColForm.ShowDialog(this.myForm);
            }
        }

        public PropertyStorage ColumnPropStorage => psColumnStorage;

        public void EditPropsToViewRow()
        {
            if (this.psRowStorage.AllowChangePropsToView)
            {
                this.ptvRowForm.Text = (this.myForm as PFForm).btnDocPropsToViewRow.Text.Replace("&", "");
                this.ptvRowForm.ShowDialog(this.myForm);
            }
        }

        public PropertyStorage RowPropStorage => psRowStorage;
        #endregion

        #region Layout
        /// <summary>
        /// Reads a user setting under the AppName section; any failure returns the default.
        /// </summary>
        public static string ReadReg(string key, string defaultValue = "")
        {
            try
            {
                return RegServer.GetUserSetting(AppName, key, defaultValue);
            }
            catch (Exception)
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// Saves a user setting under AppName; failures are ignored.
        /// </summary>
        internal static void writeReg(string key, string value)
        {
            try
            {
                RegServer.SaveUserSetting(AppName, key, value);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Reads the saved mode on every call. Vertical sets a minimum form width of 230 with fixed
        /// splitters; horizontal sets 560 with expandable splitters reset to their default expanded
        /// states.
        /// </summary>
        public void SetLayoutMode()
        {
            LayoutModeEnum layoutMode = this.LayoutMode;
            this.spcPF.ControlDocked.Dock = layoutModeDock[(int)layoutMode, 0];
            this.spcStd.ControlDocked.Dock = layoutModeDock[(int)layoutMode, 1];
            this.spcPart.ControlDocked.Dock = layoutModeDock[(int)layoutMode, 3];

            if (layoutMode == LayoutModeEnum.VERTICAL)
            {
                this.FindForm().MinimumSize = new System.Drawing.Size(230, this.MinimumSize.Height);
                this.spcStd.spDock.Expandable = false;
                this.spcPF.spDock.Expandable = false;
                this.spcPart.spDock.Expandable = false;
            }
            else
            {
                this.FindForm().MinimumSize = new System.Drawing.Size(560, this.MinimumSize.Height);
                this.spcStd.spDock.Expandable = true;
                this.spcPF.spDock.Expandable = true;
                this.spcPart.spDock.Expandable = true;
                this.spcStd.spDock.Expanded = true;
                this.spcPF.spDock.Expanded = false;
                this.spcPart.spDock.Expanded = true;
            }
        }


        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public LayoutModeEnum LayoutMode
        {
            // Stored as a numeric string with "0" (HORIZONTAL) as the default; for example "1"
            // reads as VERTICAL.
            get { return (LayoutModeEnum)Convert.ToInt32(FormSet.GetIt2(Branding.AppName, KEY_LAYOUT_MODE, Convert.ToString((int)LayoutModeEnum.HORIZONTAL))); }
            set { FormSet.SaveIt(Branding.AppName, KEY_LAYOUT_MODE, Convert.ToString((int)value)); }
        }

        #endregion

        /// <summary>
        ///  Norm- bzw. Normtypbenutzer
        /// </summary>
        public enum StandardUserEnum
        {
            /// <summary>
            /// Both is the union of the two bits, so masking with Standard is non-zero for Standard
            /// and for Both.
            /// </summary>
            Both = 0x1 + 0x2,// 0b0000_0011,
            Standard = 0x1,  // 0b0000_0001,
            User = 0x2,      // 0b0000_0010,
        }

        #region Control
        /// <summary>
        /// With EndInit, implements ISupportInitialize: filter changes between the two calls are
        /// applied once at the end.
        /// </summary>
        public void BeginInit()
        {
            this.isInit = true;
        }

        /// <summary>
        /// Applies a deferred filter change once.
        /// </summary>
        public void EndInit()
        {
            this.isInit = false;
            if (this.isFilterChanged)
            {
                this.OnFilterChanged();
            }
        }

        public bool IsStdTabSelected => this.tcFinder.SelectedTab == this.tpStd;

        /// <summary>
        /// Runs synchronously on the form's thread via Invoke. It reloads the settings and the
        /// database connection, refreshes properties, sets DBCache.UseDB off and on again, and
        /// reloads storages, categories, the query report and bookmarks. It then clears the current
        /// document. Exceptions are ignored.
        /// </summary>
        public void RefreshDB()
        {
            this.myForm.Invoke(new Action(() =>
            {
                frmWaitProcess waitForm = null;
                bool wasCollapsed = this._VPMControlCollapsed;
                try
                {
                    waitForm = new frmWaitProcess();
                    waitForm.pcbIcon.Image = Properties.Resources.DatabaseRefresh;
                    waitForm.pcbIcon.Visible = true;
                    waitForm.lblMessage.Text = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "strRefreshingDB", "Refreshing DB, please wait."];
                    waitForm.Show(this.myForm);
                    Application.DoEvents();

                    Settings.LoadSettings(true);
                    DBInfo.SetNewDBInfo(Settings.DBServer, Settings.DBName, Settings.DBType, Settings.DBServerUser, Settings.DBServerPwd, "", "", "", true, Settings.IsServerLocal);
                    this.updateDBNameInGroupHeader();
                    DBProp.RefreshProperties();
                    DBCache.UseDB = false;
                    DBCache.UseDB = true;

                    this.psColumnStorage.SynchronizeDB();
                    this.psRowStorage.SynchronizeDB();

                    // Categories and the query report reload only when the filter includes
                    // standard parts.
                    if (this.StandardUserFilter != StandardUserEnum.User)
                    {
                        this.RefreshCategories();
                        this.qbStdQueryBuilder.qrReport.Rebind();
                    }
                    this.DocBookmarkRebind();

                    // The field is replaced directly, and OnDocumentChanged is called with empty
                    // arguments, so the panes rebuild for the empty document.
                    this.doc = new DBDocument();
                    this.OnDocumentChanged(new DBDocument.DocumentEventArgs());

                    // Reloading the categories can reopen the part pane through
                    // OnCategorySelected, so a pane that was collapsed before the refresh is
                    // collapsed again.
                    if (wasCollapsed)
                    {
                        this.SetVPMContainerExpanded(false);
                    }
                    this.OnDocumentSelected();
                }
                catch (Exception)
                {
                }
                finally
                {
                    waitForm.Close();
                }
            }));
        }

        /// <summary>
        /// Multi-select switches both result grids to ListBox selection; false returns them to
        /// single-row selection.
        /// </summary>
        [DefaultValue(false)]
        public bool AllowMultiSelect
        {
            get { return this.allowMulSelect; }
            set
            {
                this.allowMulSelect = value;
                SelectionModeEnum mode = value ? SelectionModeEnum.ListBox : SelectionModeEnum.Row;
                this.dlvStdParts.SelectionMode = mode;
                this.dlvStdRes.SelectionMode = mode;
            }
        }

        [DefaultValue(true)]
        public bool UseRecallLastStd
        {
            get { return this.mUseRecallLastStd; }
            set { this.mUseRecallLastStd = value; }
        }

        /// <summary>
        /// Wählt Kategorie und Dokument aus, bzw. merkt die Auswahl vor, solange das Control nicht sichtbar ist.
        /// </summary>
        /// <param name="catID">Kategorie-ID, ein Wert aus <see cref="SelectIDEnum"/> oder -1 für die Auswahl nur über die Dokument-ID.</param>
        /// <param name="docID">Dokument-ID oder ein Wert aus <see cref="SelectIDEnum"/>.</param>
        protected void TrySelectDoc(int catID, int docID, ref Category selCat, ref DBDocument selDoc, bool ForceDocSelect = true)
        {
            // Ignores a category ID that is not -1, not a SelectIDEnum value and not a known
            // category; nothing is stored in that case.
            if (catID != -1 && !Enum.IsDefined(typeof(SelectIDEnum), catID) && !this.cdStdCats.Contains(catID)) return;

            this.plannedCatID = catID;
            this.plannedDocID = docID;
            // While the control is hidden or not yet created, the request is only remembered;
            // OnVisibleChanged replays it with the stored IDs once the control becomes visible.
            this.isPlannedSelect = !this.Visible || !this.Created;
            if (this.isPlannedSelect) return;

            // FIRST picks the first category when any exist, ALONE picks the only one. Example: -3
            // with two categories stays -3 and then matches neither branch below.
            if (catID == (int)SelectIDEnum.FIRST && this.cdStdCats.Count > 0 || catID == (int)SelectIDEnum.ALONE && this.cdStdCats.Count == 1)
            {
                catID = this.cdStdCats.Value(0).ID;
            }

            // Selection by category needs the standard tab, which exists only when the filter
            // includes Standard; EMPTY (0) also comes here.
            if (catID >= 0 && this.tcFinder.Tabs.Contains(this.tpStd))
            {
                // AllowSelectFirst is a static flag shared by all DocumentListView instances; it
                // is restored in the finally block.
                DocumentListView.AllowSelectFirst = docID == (int)SelectIDEnum.FIRST;
                this.forceDocSelect = ForceDocSelect;
                try
                {
                    this.tcFinder.SelectedTab = this.tpStd;
                    this.ccStdCatQuery.Visible = true;

                    // Falls back to the last remembered category viewer (cvStdCats by default).
                    // StdCat_VisibleChanged makes a viewer active when it becomes visible, and the
                    // next lines rely on actCatViewer being set by then.
                    if (this.actCatViewer == null || !this.actCatViewer.ContainsID(catID))
                    {
                        this.swcStdCatQuery.SelectedControlName = ReadReg(LAST_STANDARD_KEY, this.cvStdCats.Name);
                    }

                    // The viewer may reject the ID; reading SelectedID back shows whether the
                    // category was really selected, and otherwise an empty Category is returned.
                    this.actCatViewer.SelectedID = catID;
                    if (this.actCatViewer.SelectedID > 0)
                    {
                        selCat = (Category)((I_CatArray)this.actCatViewer.DataSource.DataSource)[this.actCatViewer.SelectedID];
                    }
                    else
                    {
                        selCat = new Category();
                    }

                    // Uses the list or the characteristics view depending on the show-parts box,
                    // and reads the selection back in the same way.
                    if (docID > 0)
                    {
                        I_DocumentListViewer viewer = null;
                        if (this.sbStdPartVPMBtns.chkShowParts.Checked)
                        {
                            viewer = this.dlvStdParts;
                        }
                        else
                        {
                            viewer = this.vpmStdParts;
                        }

                        viewer.SelectedID = docID;
                        if (viewer.SelectedID > 0)
                        {
                            selDoc = (DBDocument)((I_DocEnumerable)viewer.DataSource.DataSource)[docID];
                        }
                        else
                        {
                            selDoc = new DBDocument();
                        }
                    }
                    else if (docID == (int)SelectIDEnum.ALONE)
                    {
                        selDoc = this.dlvStdParts.TrySelectDocument();
                    }
                }
                catch (Exception)
                {
                }
                finally
                {
                    DocumentListView.AllowSelectFirst = true;
                    this.forceDocSelect = true;
                }
                // Returns here even when the block above threw, so the selection by document ID
                // below is never tried.
                return;
            }

            // -1 selects purely by document ID: the document is loaded with its property values,
            // then selected in the active viewer if it contains it, or directly with the viewer's
            // selection cleared. An ID that fails to load does nothing.
            if (catID == -1)
            {
                DBDocument loadDoc = new DBDocument();
                if (DBDoc.GetDoc(docID, loadDoc))
                {
                    loadDoc.DB_ReadPropVals(true);
                    if (this.actDocViewer == null)
                    {
                        this.OnDocumentSelected(loadDoc);
                        return;
                    }
                    if (this.actDocViewer.ContainsID(docID))
                    {
                        this.actDocViewer.SelectedID = docID;
                        return;
                    }
                    this.actDocViewer.SelectedID = 0;
                    this.OnDocumentSelected(loadDoc);
                }
            }
        }

        /// <summary>
        /// Rebuilds the tab list from the user filter and keeps the previous tab selected if it is
        /// still present.
        /// </summary>
        protected void ResetTabPages()
        {
            this.tcFinder.SuspendLayout();
            var selTab = this.tcFinder.SelectedTab;
            this.tcFinder.Tabs.Clear();
            if (((int)this.mStdUser & (int)StandardUserEnum.Standard) > 0)
            {
                this.tcFinder.Tabs.Add(this.tpStd);
            }
            if (this.tcFinder.Tabs.Contains(selTab))
            {
                this.tcFinder.SelectedTab = selTab;
            }
            this.tcFinder.ResumeLayout();
            this.areTabPagesSet = true;
        }

        /// <summary>
        /// Enables or disables a left-side switch button; disabling the control that is shown first
        /// switches to the last remembered category viewer. Controls without a button are left
        /// alone.
        /// </summary>
        protected void ResetStdPage(Control ctr, bool enable)
        {
            ButtonC button = this.swbStdCatQuery.GetSwitchButton(ctr);
            if (button == null) return;

            if (!enable && this.swcStdCatQuery.SelectedControl == ctr)
            {
                this.swcStdCatQuery.SelectedControlName = ReadReg(LAST_STANDARD_KEY, this.cvStdCats.Name);
            }
            button.Enabled = enable;
        }

        /// <summary>
        /// The bookmark and query pages follow the license; the tabs are built here only if the
        /// filter setter has not built them.
        /// </summary>
        protected void Init_ResetStdPages()
        {
            this.ResetStdPage(this.cvStdCatBms, LicMode.allowBookmarks());
            this.ResetStdPage(this.swcStdQueryCatBuilder, LicMode.allowQuery());
            if (!this.areTabPagesSet)
            {
                this.ResetTabPages();
            }
        }

        /// <summary>
        /// Replays a pending selection; if the control is still hidden, TrySelectDoc keeps the
        /// request pending. Once visible, the part pane opens only when a category is selected.
        /// </summary>
        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (this.isPlannedSelect)
            {
                Category selCat = null;
                DBDocument selDoc = null;
                this.TrySelectDoc(this.plannedCatID, this.plannedDocID, ref selCat, ref selDoc);
            }
            if (this.Visible)
            {
                this.SetVPMContainerExpanded(this.cStdCat.ID > 0);
            }
        }

        /// <summary>
        /// Binds the hosting form, so settings are saved when it closes and both property dialogs
        /// use its icon.
        /// </summary>
        internal void Init(PFForm parentForm)
        {
            this.myForm = parentForm;
            if (this.myForm != null)
            {
                this.myForm.Closing += this.myForm_Closing;
            }
            this.ptvColForm.Icon = this.myForm.Icon;
            this.ptvRowForm.Icon = this.myForm.Icon;
        }

        /// <summary>
        /// Joins the main text and each failed file with blank lines, for example the message, an
        /// empty line, then a storage file name.
        /// </summary>
        protected void ShowErrConfigMessage(string MainMessage)
        {
            if (this.ErrConfigFileList.Count == 0) return;

            string message = MainMessage;
            for (int i = 0; i <= this.ErrConfigFileList.Count - 1; i++)
            {
                message = message + "\r\n\r\n" + this.ErrConfigFileList[i];
            }
            MsgBox.Create().Show(message, Branding.AppName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, (MessageBoxOptions)0x40000, null, HelpNavigator.Index, true, null);
        }

        /// <summary>
        /// Saves what Init_LoadControlsSettings restores. The error list is cleared, then refilled
        /// by the store steps. A failure to save the query report is ignored, and any failed files
        /// are reported.
        /// </summary>
        private void myForm_Closing(object sender, CancelEventArgs e)
        {
            FormSet.SaveIt(Branding.AppName, this.swcStdCatQuery.Name, this.swcStdCatQuery.SelectedControlName);

            this.spcPF.SaveSetting(Branding.AppName);
            this.spcStd.SaveSetting(Branding.AppName);
            this.spcPart.SaveSetting(Branding.AppName);

            this.dlvBookmarks.SaveSetting(Branding.AppName);
            this.dlvStdParts.SaveSetting(Branding.AppName);
            this.dlvStdRes.SaveSetting(Branding.AppName);

            this.dcpPart.SaveSettings(Branding.AppName);

            this.ErrConfigFileList.Clear();
            this.psRowStorage.Store(this.ErrConfigFileList);
            this.psColumnStorage.Store(this.ErrConfigFileList);
            this.baDocBmk.SaveFile(this.ErrConfigFileList, false);
            ((catBookmark)this.cvStdCatBms).SaveBmkFile();
            this.qbStdQueryBuilder.epgTerm.SaveHistory();
            try
            {
                this.qbStdQueryBuilder.qrReport.SaveToFile();
            }
            catch (Exception)
            {
            }
            this.ShowErrConfigMessage(LocalLRS.GetStr("strErrWriteUserConfig"));
        }

        public HelpProvider HelpProvider => this.hpPF;

        private void tcFinder_SelectedIndexChanged(object sender, EventArgs e)
        {
        }
        #endregion

        #region Find
        /// <summary>
        /// Moves the FindFirst and FindNext handlers from the old manager to the new one; the new
        /// value must not be null.
        /// </summary>
        internal AlleVia.SMAP.Controls.FindManagerItem findManager
        {
            get => this._findManager;
            set
            {
                if (this._findManager != null)
                {
                    this.findManager.FindFirst -= this.FindFirst;
                    this.findManager.FindNext -= this.FindNext;
                }

                this._findManager = value;

                this.findManager.FindFirst += this.FindFirst;
                this.findManager.FindNext += this.FindNext;
            }
        }

        private FindManagerItem _findManager;
        /// <summary>
        /// FindDocs maps each found document to a number packing category ID and version; FindCats
        /// holds the distinct numbers, FindIndex is the 1-based current group, and FindCatDocs
        /// holds the group's document IDs not yet visited.
        /// </summary>
        internal Dictionary<DBDocument, long> FindDocs;
        private long[] FindCats;
        private int FindIndex;
        private List<int> FindCatDocs;
        private int FindCatID;
        private int FindCatVer;
        
        /// <summary>
        /// Searches the database, counts the results and, when there are any, resets the walk and
        /// shows the first hit through FindNext.
        /// </summary>
        public void FindFirst(object sender, AlleVia.SMAP.Controls.FindManagerItem.FindEventArgs e)
        {
            this.FindForm().Cursor = Cursors.WaitCursor;
            try
            {
                if (this.FindDocs != null)
                {
                    this.FindDocs.Clear();
                    this.FindDocs = null;
                }

                this.FindDocs = FindManagerItem.FindDocumentsInDB(e.Query, e.WholeWord, e.CaseSensitive);
                this.FindCats = this.FindDocs.Values.Distinct().ToArray();
            }
            finally
            {
                this.FindForm().Cursor = Cursors.Default;
            }

            e.ResultsFound = this.FindDocs.Count;

            // FindNext ausführen, wenn Dokumente vorhanden sind.
            if (this.FindDocs.Count > 0)
            {
                this.FindIndex = 0;
                this.FindCatDocs = new List<int>();
                this.FindNext(sender, e);
            }
        }


        public void FindNext(object sender, AlleVia.SMAP.Controls.FindManagerItem.FindEventArgs e)
        {
            if (this.FindDocs == null) return;

            if (this.FindDocs.Count == 0) return;

            // A new group starts when the current one is used up or the caller asks to skip it;
            // after the last group the walk wraps, for example from 3 of 3 back to 1.
            if (this.FindCatDocs.Count == 0 || e.SkipGroup)
            {
                this.FindIndex++;
                if (this.FindIndex > this.FindCats.Count()) this.FindIndex = 1; // Am Ende von den Kategorien beginnen.

                // The packed number is split by 10000000000: 120000000003 gives category 12 and
                // version 3.
                this.FindCatID = System.Convert.ToInt32(this.FindCats[this.FindIndex - 1] / 10000000000L);
                this.FindCatVer = System.Convert.ToInt32(this.FindCats[this.FindIndex - 1] - this.FindCatID * 10000000000L);

                this.FindCatDocs = this.FindDocs.Where(pair => pair.Value == this.FindCats[this.FindIndex - 1]).Select(pair => pair.Key.ID).ToList();
            }

            // einen Eintrag in der Liste bemerken.
            int selectedDoc = this.FindSelectDoc(this.FindCatDocs.ToArray());
            // Each successfully selected document leaves the list, so the next call moves on; a
            // failed selection (-1) leaves the list unchanged.
            if (selectedDoc > 0) this.FindCatDocs.Remove(selectedDoc);
        }

        /// <summary>
        /// Selects one of the given documents in the current search category while showing the wait
        /// cursor.
        /// </summary>
        internal int FindSelectDoc(int[] doc_ids)
        {
            try
            {
                this.FindForm().UseWaitCursor = true;
                return this.TrySelectStd(this.FindCatID, doc_ids);
            }
            finally
            {
                this.FindForm().UseWaitCursor = false;
            }
        }

        /// <summary>
        /// Returns the category's branch, or the ID as text when it is unknown, for example "12".
        /// </summary>
        public string GetCatBranch(int id_cat)
        {
            if (this.cdStdCats != null && this.cdStdCats.Contains(id_cat))
            {
                return this.cdStdCats[id_cat].Branch;
            }

            return id_cat.ToString();
        }
        #endregion

        /// <summary>
        /// Wählt den Standardeintrag (Normteil) mit der gesuchten Kategorie aus.
        /// </summary>
        /// <param name="catID">Die gesuchte Kategorie.</param>
        /// <param name="docID">Das Dokument, das in der Kategorie ausgewählt werden soll.</param>
        /// <returns>Die ID des ausgewählten Dokuments.</returns>
        protected int TrySelectStd(int catID , int[] docID)
        {
            // Unknown categories give -1. While hidden only plannedCatID is stored, with
            // plannedDocID left as it was, and -1 is returned. Otherwise it shows the parts list,
            // loads the category and returns the ID selected from docID, or -1 on error.
            if (!this.cdStdCats.Contains(catID)) return -1;
            this.plannedCatID = catID;
            this.isPlannedSelect = !this.Visible;
            if (this.isPlannedSelect) return -1;

            this.sbStdPartVPMBtns.ShowPartsList();
            DocumentListView.AllowSelectFirst = false;
            try {

                if (this.actCatViewer == null || !this.actCatViewer.ContainsID(catID))
                {
                    this.swcStdCatQuery.SelectedControlName = ReadReg(LAST_STANDARD_KEY, this.cvStdCats.Name);
                }

                this.OnCategorySelected(catID, new[] { catID });
                return this.dlvStdParts.SelectDoc(docID);
            }
            catch (Exception)
            {
                return -1;
            } finally {
                DocumentListView.AllowSelectFirst = true;
            }
        }

        /// <summary>
        /// Only the three plain category viewers count; focus in the category bookmark viewer does
        /// not.
        /// </summary>
        private bool isCategoryControlFocused()
        {
            return this.clvStdCats.Focused || this.vnStdCats.Focused || this.cvStdCats.Focused;
        }
    }
}
