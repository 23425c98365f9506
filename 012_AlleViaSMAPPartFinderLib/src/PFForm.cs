/*
 * Builds the ribbon main window that hosts a PFCore control and wraps it for callers. Ribbon
 * buttons and switches are bound to commands that pfc exposes, and pfc's selection, query and
 * document events are re-raised with the form as sender. Window size and position are saved and
 * restored separately for each layout mode through FormSet, and the isModeGet and isModeChanging
 * flags decide when saving may happen. Closing normally hides the form behind a tray icon unless
 * ExitAppOnClose is set, and another process can show or close it by sending custom window
 * messages. An optional ActionControl is docked at the bottom of ccPF whenever the form is
 * visible.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Base;
#endregion

namespace AlleVia.SMAP.PartFinderLib
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public class PFForm : AlleVia.Common.UserInterfaces.Controls.FormC
    {
        #region Data
        // --------------------------------------------------------------------
        //		DATA
        // --------------------------------------------------------------------
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// The Status, Revision and Version captions and their value labels sit in paManageProps;
        /// SetManagePanel fills the three value labels from the selected document.
        /// </summary>
        protected internal  AlleVia.Common.UserInterfaces.Controls.LabelC  lblStatusLabel;
        protected internal  AlleVia.Common.UserInterfaces.Controls.LabelC lblRevisionLabel;
        protected internal  AlleVia.Common.UserInterfaces.Controls.LabelC lblVersionLabel;
        protected internal  AlleVia.Common.UserInterfaces.Controls.LabelC lblStatus;
        protected internal  AlleVia.Common.UserInterfaces.Controls.LabelC lblRevision;
        protected internal  AlleVia.Common.UserInterfaces.Controls.LabelC lblVersion;

        //Object Connection
        //DB Connection
        protected internal PFCore pfc;
        /// <summary>
        /// Hosts pfc filling the client area, and also holds whichever ActionControl SetActCtr
        /// docks at its bottom.
        /// </summary>
        protected internal AlleVia.SMAP.Controls.Visibility.ContainerControl  ccPF;

        /// <summary>
        /// SetToolbarVisible hides this panel on every layout change, so it stays hidden once the
        /// form has been loaded.
        /// </summary>
        protected internal Panel paManageProps;
        private ImageList imButtons;
        internal AlleVia.Common.UserInterfaces.Controls.RibbonMainC ribbonMain;
        internal DevComponents.DotNetBar.RibbonPanel rbpHome;
        internal DevComponents.DotNetBar.RibbonBar rbbMain;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnToolPartEd;
        internal DevComponents.DotNetBar.RibbonTabItem rtabHome;
        private AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC mnuAppearance;
        private AlleVia.Common.UserInterfaces.Controls.StyleOptionButton btnAppearance;
        private AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC btnHelp;
        private AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC btnAbout;
        internal DevComponents.DotNetBar.RibbonBar rbbBookmarks;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnCatAddBookmark;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnCatRemoveBookmark;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnRefreshDB;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnRefreshCAD;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnDocQuickView;
        protected AlleVia.Common.LangRes langRes1;
        protected NotifyIcon niPF;
        protected ContextMenu cmNIPF;
        internal MenuItem miShowPF;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnManageDB;
        private AlleVia.Common.UserInterfaces.Controls.HelpButtonC btnHelpSwitch;
        private DevComponents.DotNetBar.RibbonPanel rbpSettings;
        private DevComponents.DotNetBar.RibbonTabItem rtabSettings;
        internal DevComponents.DotNetBar.RibbonBar rbbSettings;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnDocPropsToViewCol;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnDocPropsToViewRow;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnToolOptions;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnDocAddBookmark;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonItemC btnDocRemoveBookmark;
        private DevComponents.DotNetBar.RibbonBar rbbLayout;
        internal DevComponents.DotNetBar.SwitchButtonItem swbShowPreview;
        internal DevComponents.DotNetBar.SwitchButtonItem swbShowProperties;
        internal DevComponents.DotNetBar.SwitchButtonItem swbHorizontalLayout;
        private DevComponents.DotNetBar.RibbonBar rbbCategoryView;
        private AlleVia.SMAP.Controls.CatViewerSettingsItem catViewerSettings;
        internal DevComponents.DotNetBar.RibbonBar rbbSearch;
        internal AlleVia.SMAP.Controls.FindManagerItem findManager;
        internal DevComponents.DotNetBar.LabelItem lblSerach;
        internal MenuItem miClosePF;

        #endregion Data
        #region Constructor

        public PFForm()
        {
            InitializeComponent();
            niPF.DoubleClick += new EventHandler(niPF_DoubleClick);
            // pfc's events are forwarded by the pfc_* handlers further down, so subscribers to
            // this form see the form as sender.
            pfc.AfterDocumentSelected += new EventHandler(pfc_AfterDocumentSelected);
            pfc.BeforeDocumentSelected += new DBDocument.DocumentCancelEventHandler(pfc_BeforeDocumentSelected);
            pfc.BeforeQuery += new CancelEventHandler(pfc_BeforeQuery);
            pfc.AfterQuery += new EventHandler(pfc_AfterQuery);
            pfc.DocumentChanged += new EventHandler(pfc_DocumentChanged);
            miClosePF.Click += new EventHandler(miClosePF_Click);
            miShowPF.Click += new EventHandler(miShowPF_Click);
            cmNIPF.Popup += new EventHandler(cmNIPF_Popup);
            // The mode is copied once now and again each time the settings item reports a change,
            // so pfc always follows the ribbon setting.
            pfc.VersionBranchesMode = catViewerSettings.VersionBranchesSetting;
            catViewerSettings.VersionBranchesChanged += (sender, e) =>
            {
                pfc.VersionBranchesMode = catViewerSettings.VersionBranchesSetting;
            };
            // The switches get the same shortcuts as the pfc commands they are bound to in
            // setCommands.
            swbShowPreview.Shortcuts.Add(pfc.cmdWinChangePreviewVis.Shortcut);
            swbShowProperties.Shortcuts.Add(pfc.cmdWinChangePropsVis.Shortcut);
            swbHorizontalLayout.Shortcuts.Add(pfc.cmdWinChangeLayout.Shortcut);

            // Everything that needs settings, resources or localization is skipped in the
            // designer.
            if (!DesignMode)
            {
                AlleVia.Common.UserInterfaces.Controls.HelpSettings helpSettings = AlleVia.SMAP.Base.Settings.CreateHelpSettings("PartFinder", helpProvider1.GetHelpKeyword(this));
                base.Initialize(LocalLRS.CreateILRSx(), BaseSettings.SettingsManagerRoaming, helpSettings);
                btnAppearance.Initialize(BaseSettings.Instance, (AlleVia.Common.ILRS)null);
                btnAbout.Image = AlleVia.SMAP.Base.Resources._16_About.ToBitmap();
                btnHelp.Image = AlleVia.SMAP.Base.Resources._16_Help.ToBitmap();
                mnuAppearance.Image = AlleVia.SMAP.Base.Resources._16_Options.ToBitmap();
                // A later assignment in this block replaces this tooltip with the localized
                // options tooltip.
                mnuAppearance.Tooltip = LocalLRS.GetStr("strOptions");
                btnHelp.Click += (sender, e) =>
                {
                    Help.ShowHelp(this, HelpNamespace, HelpKeyword);
                };
                btnAbout.Click += (sender, e) =>
                {
                    OnShowAbout();
                };
                btnAbout.Text = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "btnAbout", "#About"];
                btnAbout.Tooltip = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "btnAbout.ToolTip", "#About tooltip"];
                mnuAppearance.Text = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "btnOptions", "#Options"];
                mnuAppearance.Tooltip = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "btnOptions.Tooltip", "#User options"];
                btnHelp.Text = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "btnHelp", "#Help"];
                btnHelp.Tooltip = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "btnHelp.Tooltip", "#Help tooltip"];
                btnHelpSwitch.Initialize((AlleVia.Common.ILRS)Lrs, BaseSettings.SettingsManagerRoaming);
                // OEM branding hides the help switch from the appearance menu.
                if (Branding.BrandingType == BRANDING_TYPE.OEM)
                {
                    btnHelpSwitch.Visible = false;
                }
                // The value labels show the no-document text until pfc raises DocumentChanged.
                lblRevision.Text = AlleVia.SMAP.Document.Document.DISPLAY_NONE;
                lblStatus.Text = AlleVia.SMAP.Document.Document.DISPLAY_NONE;
                lblVersion.Text = AlleVia.SMAP.Document.Document.DISPLAY_NONE;
                this.Text = PFCore.AppName;
                setCommands();
                // The tab captions are assigned after langRes1.EndInit, so they are the last
                // values written to those tabs.
                langRes1.EndInit();
                rtabHome.Text = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.PartFinderLib", "tabHome", "Home"];
                rtabSettings.Text = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.PartFinderLib", "tabSettings", "Settings"];
                // Read from settings, so whether closing hides or exits depends on the stored
                // option; miClosePF_Click can later force it to true.
                ExitAppOnClose = AlleVia.SMAP.Base.Settings.ExitPFonClose;
            }
        }

        /// <summary>
        /// Binds each ribbon button to a pfc command. The three layout switches are bound to
        /// commands as well, and each also gets switch_Click_Handler, which flips its Value on
        /// every click.
        /// </summary>
        protected void setCommands()
        {
            btnCatAddBookmark.Command = pfc.cmdCatAddBookmark;
            btnCatRemoveBookmark.Command = pfc.cmdCatRemoveBookmark;
            btnDocAddBookmark.Command = pfc.cmdDocAddBookmark;
            btnDocRemoveBookmark.Command = pfc.cmdDocRemoveBookmark;
            btnDocQuickView.Command = pfc.cmdDocQuickView;
            btnRefreshCAD.Command = pfc.cmdRefreshCAD;
            btnRefreshDB.Command = pfc.cmdRefreshDB;
            btnToolPartEd.Command = pfc.cmdToolPartEd;
            btnToolOptions.Command = pfc.cmdToolOptions;
            btnDocPropsToViewCol.Command = pfc.cmdDocPropsToViewCol;
            btnDocPropsToViewRow.Command = pfc.cmdDocPropsToViewRow;
            btnManageDB.Command = pfc.cmdManageDB;
            swbHorizontalLayout.Command = pfc.cmdWinChangeLayout;
            swbHorizontalLayout.Click += new EventHandler(switch_Click_Handler);
            swbShowPreview.Command = pfc.cmdWinChangePreviewVis;
            swbShowPreview.Click += new EventHandler(switch_Click_Handler);
            swbShowProperties.Command = pfc.cmdWinChangePropsVis;
            swbShowProperties.Click += new EventHandler(switch_Click_Handler);
        }

        /// <summary>
        /// Disposes the designer container, which owns langRes1, niPF and imButtons, before the
        /// base form.
        /// </summary>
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

        /// <summary>
        /// Designer layout: creates every control, suspends layout while properties are set, and
        /// ends initialization of langRes1 and pfc before layout resumes.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PFForm));
            this.langRes1 = new AlleVia.Common.LangRes(this.components);
            this.niPF = new System.Windows.Forms.NotifyIcon(this.components);
            this.cmNIPF = new System.Windows.Forms.ContextMenu();
            this.miShowPF = new System.Windows.Forms.MenuItem();
            this.miClosePF = new System.Windows.Forms.MenuItem();
            this.imButtons = new System.Windows.Forms.ImageList(this.components);
            this.paManageProps = new System.Windows.Forms.Panel();
            this.lblVersion = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblRevision = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblStatus = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblVersionLabel = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblRevisionLabel = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblStatusLabel = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.ribbonMain = new AlleVia.Common.UserInterfaces.Controls.RibbonMainC();
            this.rbpHome = new DevComponents.DotNetBar.RibbonPanel();
            this.rbbSearch = new DevComponents.DotNetBar.RibbonBar();
            this.findManager = new AlleVia.SMAP.Controls.FindManagerItem();
            this.lblSerach = new DevComponents.DotNetBar.LabelItem();
            this.rbbBookmarks = new DevComponents.DotNetBar.RibbonBar();
            this.btnCatAddBookmark = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.btnDocAddBookmark = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.btnCatRemoveBookmark = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.btnDocRemoveBookmark = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.rbbMain = new DevComponents.DotNetBar.RibbonBar();
            this.btnToolPartEd = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.btnManageDB = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.btnRefreshDB = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.btnRefreshCAD = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.btnDocQuickView = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.rbpSettings = new DevComponents.DotNetBar.RibbonPanel();
            this.rbbLayout = new DevComponents.DotNetBar.RibbonBar();
            this.swbShowPreview = new DevComponents.DotNetBar.SwitchButtonItem();
            this.swbShowProperties = new DevComponents.DotNetBar.SwitchButtonItem();
            this.swbHorizontalLayout = new DevComponents.DotNetBar.SwitchButtonItem();
            this.rbbCategoryView = new DevComponents.DotNetBar.RibbonBar();
            this.catViewerSettings = new AlleVia.SMAP.Controls.CatViewerSettingsItem();
            this.rbbSettings = new DevComponents.DotNetBar.RibbonBar();
            this.btnDocPropsToViewCol = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.btnDocPropsToViewRow = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.btnToolOptions = new AlleVia.Common.UserInterfaces.Controls.ButtonItemC();
            this.rtabHome = new DevComponents.DotNetBar.RibbonTabItem();
            this.rtabSettings = new DevComponents.DotNetBar.RibbonTabItem();
            this.mnuAppearance = new AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC();
            this.btnAppearance = new AlleVia.Common.UserInterfaces.Controls.StyleOptionButton();
            this.btnHelpSwitch = new AlleVia.Common.UserInterfaces.Controls.HelpButtonC();
            this.btnAbout = new AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC();
            this.btnHelp = new AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC();
            this.ccPF = new AlleVia.SMAP.Controls.Visibility.ContainerControl();
            this.pfc = new PFCore();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.paManageProps.SuspendLayout();
            this.ribbonMain.SuspendLayout();
            this.rbpHome.SuspendLayout();
            this.rbbSearch.SuspendLayout();
            this.rbpSettings.SuspendLayout();
            this.rbbCategoryView.SuspendLayout();
            this.ccPF.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pfc)).BeginInit();
            this.SuspendLayout();
            // 
            // vlValidator
            // 
            this.langRes1.SetLRSable(this.vlValidator, AlleVia.Common.LRSOption.Yes);
            // 
            // langRes1
            // 
            this.langRes1.CallInEndInit = false;
            this.langRes1.ControlClass = "PFForm";
            this.langRes1.Namespace = "";
            this.langRes1.Parent = this;
            // 
            // niPF
            // 
            this.niPF.ContextMenu = this.cmNIPF;
            this.niPF.Icon = ((System.Drawing.Icon)(resources.GetObject("niPF.Icon")));
            this.langRes1.SetLRSable(this.niPF, AlleVia.Common.LRSOption.Yes);
            this.niPF.Text = "Part Finder";
            // 
            // cmNIPF
            // 
            this.langRes1.SetLRSable(this.cmNIPF, AlleVia.Common.LRSOption.Yes);
            this.cmNIPF.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miShowPF,
            this.miClosePF});
            // 
            // miShowPF
            // 
            this.miShowPF.Index = 0;
            this.langRes1.SetLRSable(this.miShowPF, AlleVia.Common.LRSOption.Yes);
            this.miShowPF.Text = "#Show PartFinder";
            // 
            // miClosePF
            // 
            this.miClosePF.Index = 1;
            this.langRes1.SetLRSable(this.miClosePF, AlleVia.Common.LRSOption.Yes);
            this.miClosePF.Text = "#Close PartFinder";
            this.miClosePF.Visible = false;
            // 
            // imButtons
            // 
            this.imButtons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imButtons.ImageStream")));
            this.langRes1.SetLRSable(this.imButtons, AlleVia.Common.LRSOption.Yes);
            this.imButtons.TransparentColor = System.Drawing.SystemColors.Control;
            this.imButtons.Images.SetKeyName(0, "");
            this.imButtons.Images.SetKeyName(1, "PartEditor8.ico");
            this.imButtons.Images.SetKeyName(2, "");
            this.imButtons.Images.SetKeyName(3, "");
            this.imButtons.Images.SetKeyName(4, "");
            this.imButtons.Images.SetKeyName(5, "");
            this.imButtons.Images.SetKeyName(6, "");
            this.imButtons.Images.SetKeyName(7, "");
            this.imButtons.Images.SetKeyName(8, "PFOptions8.ico");
            this.imButtons.Images.SetKeyName(9, "");
            this.imButtons.Images.SetKeyName(10, "");
            this.imButtons.Images.SetKeyName(11, "24_WhereUsedInProjects.ico");
            // 
            // paManageProps
            // 
            this.paManageProps.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.paManageProps.Controls.Add(this.lblVersion);
            this.paManageProps.Controls.Add(this.lblRevision);
            this.paManageProps.Controls.Add(this.lblStatus);
            this.paManageProps.Controls.Add(this.lblVersionLabel);
            this.paManageProps.Controls.Add(this.lblRevisionLabel);
            this.paManageProps.Controls.Add(this.lblStatusLabel);
            this.paManageProps.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.paManageProps.Location = new System.Drawing.Point(686, 8);
            this.langRes1.SetLRSable(this.paManageProps, AlleVia.Common.LRSOption.Yes);
            this.paManageProps.Name = "paManageProps";
            this.paManageProps.Size = new System.Drawing.Size(136, 42);
            this.paManageProps.TabIndex = 12;
            // 
            // lblVersion
            // 
            this.lblVersion.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblVersion.BackColor = System.Drawing.Color.Transparent;
            this.lblVersion.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblVersion.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblVersion.Location = new System.Drawing.Point(52, 28);
            this.langRes1.SetLRSable(this.lblVersion, AlleVia.Common.LRSOption.No);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(0, 0);
            this.lblVersion.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblVersion.TabIndex = 5;
            // 
            // lblRevision
            // 
            this.lblRevision.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblRevision.BackColor = System.Drawing.Color.Transparent;
            this.lblRevision.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblRevision.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblRevision.Location = new System.Drawing.Point(52, 14);
            this.langRes1.SetLRSable(this.lblRevision, AlleVia.Common.LRSOption.No);
            this.lblRevision.Name = "lblRevision";
            this.lblRevision.Size = new System.Drawing.Size(0, 0);
            this.lblRevision.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblRevision.TabIndex = 3;
            // 
            // lblStatus
            // 
            this.lblStatus.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblStatus.BackColor = System.Drawing.Color.Transparent;
            this.lblStatus.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblStatus.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblStatus.Location = new System.Drawing.Point(52, 0);
            this.langRes1.SetLRSable(this.lblStatus, AlleVia.Common.LRSOption.No);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(0, 0);
            this.lblStatus.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblStatus.TabIndex = 1;
            // 
            // lblVersionLabel
            // 
            this.lblVersionLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblVersionLabel.BackColor = System.Drawing.Color.Transparent;
            this.lblVersionLabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblVersionLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblVersionLabel.Location = new System.Drawing.Point(0, 28);
            this.langRes1.SetLRSable(this.lblVersionLabel, AlleVia.Common.LRSOption.Yes);
            this.lblVersionLabel.Name = "lblVersionLabel";
            this.lblVersionLabel.Size = new System.Drawing.Size(50, 16);
            this.lblVersionLabel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblVersionLabel.TabIndex = 4;
            this.lblVersionLabel.Text = "#Version:";
            this.lblVersionLabel.TextAlignment = System.Drawing.StringAlignment.Far;
            // 
            // lblRevisionLabel
            // 
            this.lblRevisionLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblRevisionLabel.BackColor = System.Drawing.Color.Transparent;
            this.lblRevisionLabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblRevisionLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblRevisionLabel.Location = new System.Drawing.Point(0, 14);
            this.langRes1.SetLRSable(this.lblRevisionLabel, AlleVia.Common.LRSOption.Yes);
            this.lblRevisionLabel.Name = "lblRevisionLabel";
            this.lblRevisionLabel.Size = new System.Drawing.Size(55, 16);
            this.lblRevisionLabel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblRevisionLabel.TabIndex = 2;
            this.lblRevisionLabel.Text = "#Revision:";
            this.lblRevisionLabel.TextAlignment = System.Drawing.StringAlignment.Far;
            // 
            // lblStatusLabel
            // 
            this.lblStatusLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblStatusLabel.BackColor = System.Drawing.Color.Transparent;
            this.lblStatusLabel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblStatusLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblStatusLabel.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.lblStatusLabel, AlleVia.Common.LRSOption.Yes);
            this.lblStatusLabel.Name = "lblStatusLabel";
            this.lblStatusLabel.Size = new System.Drawing.Size(45, 16);
            this.lblStatusLabel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblStatusLabel.TabIndex = 0;
            this.lblStatusLabel.Text = "#Status:";
            this.lblStatusLabel.TextAlignment = System.Drawing.StringAlignment.Far;
            // 
            // ribbonMain
            // 
            this.ribbonMain.AutoExpand = false;
            this.ribbonMain.BackColor = System.Drawing.Color.FromArgb(255, 255, 255);
            this.ribbonMain.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.ribbonMain.CanCustomize = false;
            this.ribbonMain.CaptionVisible = true;
            this.ribbonMain.Controls.Add(this.rbpHome);
            this.ribbonMain.Controls.Add(this.rbpSettings);
            this.ribbonMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.ribbonMain.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.ribbonMain.ForeColor = System.Drawing.Color.Black;
            this.ribbonMain.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.rtabHome,
            this.rtabSettings,
            this.mnuAppearance,
            this.btnAbout,
            this.btnHelp});
            this.ribbonMain.KeyTipsFont = new System.Drawing.Font("Tahoma", 7F);
            this.ribbonMain.Location = new System.Drawing.Point(5, 1);
            this.langRes1.SetLRSable(this.ribbonMain, AlleVia.Common.LRSOption.No);
            this.ribbonMain.MinimumSize = new System.Drawing.Size(0, 148);
            this.ribbonMain.Name = "ribbonMain";
            this.ribbonMain.Size = new System.Drawing.Size(816, 148);
            this.ribbonMain.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.ribbonMain.SystemText.MaximizeRibbonText = "&Maximize the Ribbon";
            this.ribbonMain.SystemText.MinimizeRibbonText = "Mi&nimize the Ribbon";
            this.ribbonMain.SystemText.QatAddItemText = "&Add to Quick Access Toolbar";
            this.ribbonMain.SystemText.QatCustomizeMenuLabel = "<b>Customize Quick Access Toolbar</b>";
            this.ribbonMain.SystemText.QatCustomizeText = "&Customize Quick Access Toolbar...";
            this.ribbonMain.SystemText.QatDialogAddButton = "&Add >>";
            this.ribbonMain.SystemText.QatDialogCancelButton = "Cancel";
            this.ribbonMain.SystemText.QatDialogCaption = "Customize Quick Access Toolbar";
            this.ribbonMain.SystemText.QatDialogCategoriesLabel = "&Choose commands from:";
            this.ribbonMain.SystemText.QatDialogOkButton = "OK";
            this.ribbonMain.SystemText.QatDialogPlacementCheckbox = "&Place Quick Access Toolbar below the Ribbon";
            this.ribbonMain.SystemText.QatDialogRemoveButton = "&Remove";
            this.ribbonMain.SystemText.QatPlaceAboveRibbonText = "&Place Quick Access Toolbar above the Ribbon";
            this.ribbonMain.SystemText.QatPlaceBelowRibbonText = "&Place Quick Access Toolbar below the Ribbon";
            this.ribbonMain.SystemText.QatRemoveItemText = "&Remove from Quick Access Toolbar";
            this.ribbonMain.TabGroupHeight = 14;
            this.ribbonMain.TabIndex = 17;
            // 
            // rbpHome
            // 
            this.rbpHome.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rbpHome.Controls.Add(this.rbbSearch);
            this.rbpHome.Controls.Add(this.rbbBookmarks);
            this.rbpHome.Controls.Add(this.rbbMain);
            this.rbpHome.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rbpHome.Location = new System.Drawing.Point(0, 55);
            this.langRes1.SetLRSable(this.rbpHome, AlleVia.Common.LRSOption.No);
            this.rbpHome.Name = "rbpHome";
            this.rbpHome.Padding = new System.Windows.Forms.Padding(3, 0, 3, 2);
            this.rbpHome.Size = new System.Drawing.Size(816, 85);
            this.rbpHome.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbpHome.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbpHome.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbpHome.TabIndex = 1;
            // 
            // rbbSearch
            // 
            this.rbbSearch.AutoOverflowEnabled = false;
            this.rbbSearch.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbSearch.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbSearch.ContainerControlProcessDialogKey = true;
            this.rbbSearch.Dock = System.Windows.Forms.DockStyle.Left;
            this.rbbSearch.DragDropSupport = true;
            this.rbbSearch.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.lblSerach,
            this.findManager});
            this.rbbSearch.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.rbbSearch.LicenseKey = "<DOTNETBAR-LICENSE-KEY>";
            this.rbbSearch.Location = new System.Drawing.Point(364, 0);
            this.langRes1.SetLRSable(this.rbbSearch, AlleVia.Common.LRSOption.Yes);
            this.rbbSearch.Name = "rbbSearch";
            this.rbbSearch.Size = new System.Drawing.Size(199, 83);
            this.rbbSearch.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rbbSearch.TabIndex = 21;
            this.rbbSearch.Text = "#Search";
            this.rbbSearch.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbSearch.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            // 
            // findManager
            // 
            this.findManager.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.langRes1.SetLRSable(this.findManager, AlleVia.Common.LRSOption.Custom);
            this.findManager.Name = "findManager";
            // 
            // lblSerach
            // 
            this.langRes1.SetLRSable(this.lblSerach, AlleVia.Common.LRSOption.Yes);
            this.lblSerach.Name = "lblSerach";
            this.lblSerach.PaddingBottom = 9;
            this.lblSerach.PaddingLeft = 4;
            this.lblSerach.PaddingTop = 6;
            this.lblSerach.Text = "#Search for:";
            // 
            // rbbBookmarks
            // 
            this.rbbBookmarks.AutoOverflowEnabled = true;
            this.rbbBookmarks.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbBookmarks.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbBookmarks.ContainerControlProcessDialogKey = true;
            this.rbbBookmarks.Dock = System.Windows.Forms.DockStyle.Left;
            this.rbbBookmarks.DragDropSupport = true;
            this.rbbBookmarks.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnCatAddBookmark,
            this.btnDocAddBookmark,
            this.btnCatRemoveBookmark,
            this.btnDocRemoveBookmark});
            this.rbbBookmarks.LicenseKey = "<DOTNETBAR-LICENSE-KEY>";
            this.rbbBookmarks.Location = new System.Drawing.Point(193, 0);
            this.langRes1.SetLRSable(this.rbbBookmarks, AlleVia.Common.LRSOption.Yes);
            this.rbbBookmarks.Name = "rbbBookmarks";
            this.rbbBookmarks.Size = new System.Drawing.Size(171, 83);
            this.rbbBookmarks.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rbbBookmarks.TabIndex = 11;
            this.rbbBookmarks.Text = "#Bookmarks";
            this.rbbBookmarks.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbBookmarks.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            // 
            // btnCatAddBookmark
            // 
            this.btnCatAddBookmark.Icon = ((System.Drawing.Icon)(resources.GetObject("btnCatAddBookmark.Icon")));
            this.btnCatAddBookmark.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnCatAddBookmark.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnCatAddBookmark, AlleVia.Common.LRSOption.Yes);
            this.btnCatAddBookmark.Name = "btnCatAddBookmark";
            this.btnCatAddBookmark.SubItemsExpandWidth = 14;
            // 
            // btnDocAddBookmark
            // 
            this.btnDocAddBookmark.Icon = ((System.Drawing.Icon)(resources.GetObject("btnDocAddBookmark.Icon")));
            this.btnDocAddBookmark.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnDocAddBookmark.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnDocAddBookmark, AlleVia.Common.LRSOption.Yes);
            this.btnDocAddBookmark.Name = "btnDocAddBookmark";
            this.btnDocAddBookmark.SubItemsExpandWidth = 14;
            this.btnDocAddBookmark.Visible = false;
            // 
            // btnCatRemoveBookmark
            // 
            this.btnCatRemoveBookmark.Icon = ((System.Drawing.Icon)(resources.GetObject("btnCatRemoveBookmark.Icon")));
            this.btnCatRemoveBookmark.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnCatRemoveBookmark.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnCatRemoveBookmark, AlleVia.Common.LRSOption.Yes);
            this.btnCatRemoveBookmark.Name = "btnCatRemoveBookmark";
            this.btnCatRemoveBookmark.SubItemsExpandWidth = 14;
            // 
            // btnDocRemoveBookmark
            // 
            this.btnDocRemoveBookmark.Icon = ((System.Drawing.Icon)(resources.GetObject("btnDocRemoveBookmark.Icon")));
            this.btnDocRemoveBookmark.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnDocRemoveBookmark.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnDocRemoveBookmark, AlleVia.Common.LRSOption.Yes);
            this.btnDocRemoveBookmark.Name = "btnDocRemoveBookmark";
            this.btnDocRemoveBookmark.SubItemsExpandWidth = 14;
            this.btnDocRemoveBookmark.Visible = false;
            // 
            // rbbMain
            // 
            this.rbbMain.AutoOverflowEnabled = true;
            this.rbbMain.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbMain.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbMain.ContainerControlProcessDialogKey = true;
            this.rbbMain.Dock = System.Windows.Forms.DockStyle.Left;
            this.rbbMain.DragDropSupport = true;
            this.rbbMain.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnToolPartEd,
            this.btnManageDB,
            this.btnRefreshDB,
            this.btnRefreshCAD,
            this.btnDocQuickView});
            this.rbbMain.LicenseKey = "<DOTNETBAR-LICENSE-KEY>";
            this.rbbMain.Location = new System.Drawing.Point(3, 0);
            this.langRes1.SetLRSable(this.rbbMain, AlleVia.Common.LRSOption.Yes);
            this.rbbMain.Name = "rbbMain";
            this.rbbMain.Size = new System.Drawing.Size(190, 83);
            this.rbbMain.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rbbMain.TabIndex = 0;
            this.rbbMain.Text = "#Main";
            this.rbbMain.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbMain.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            // 
            // btnToolPartEd
            // 
            this.btnToolPartEd.Icon = ((System.Drawing.Icon)(resources.GetObject("btnToolPartEd.Icon")));
            this.btnToolPartEd.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnToolPartEd.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnToolPartEd, AlleVia.Common.LRSOption.Yes);
            this.btnToolPartEd.Name = "btnToolPartEd";
            this.btnToolPartEd.SubItemsExpandWidth = 14;
            // 
            // btnManageDB
            // 
            this.btnManageDB.Icon = ((System.Drawing.Icon)(resources.GetObject("btnManageDB.Icon")));
            this.btnManageDB.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnManageDB.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnManageDB, AlleVia.Common.LRSOption.Yes);
            this.btnManageDB.Name = "btnManageDB";
            // 
            // btnRefreshDB
            // 
            this.btnRefreshDB.Icon = ((System.Drawing.Icon)(resources.GetObject("btnRefreshDB.Icon")));
            this.btnRefreshDB.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnRefreshDB.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnRefreshDB, AlleVia.Common.LRSOption.Yes);
            this.btnRefreshDB.Name = "btnRefreshDB";
            this.btnRefreshDB.SubItemsExpandWidth = 14;
            // 
            // btnRefreshCAD
            // 
            this.btnRefreshCAD.Icon = ((System.Drawing.Icon)(resources.GetObject("btnRefreshCAD.Icon")));
            this.btnRefreshCAD.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnRefreshCAD.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnRefreshCAD, AlleVia.Common.LRSOption.Yes);
            this.btnRefreshCAD.Name = "btnRefreshCAD";
            this.btnRefreshCAD.SubItemsExpandWidth = 14;
            // 
            // btnDocQuickView
            // 
            this.btnDocQuickView.Icon = ((System.Drawing.Icon)(resources.GetObject("btnDocQuickView.Icon")));
            this.btnDocQuickView.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnDocQuickView.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnDocQuickView, AlleVia.Common.LRSOption.Yes);
            this.btnDocQuickView.Name = "btnDocQuickView";
            // 
            // rbpSettings
            // 
            this.rbpSettings.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rbpSettings.Controls.Add(this.rbbLayout);
            this.rbpSettings.Controls.Add(this.rbbCategoryView);
            this.rbpSettings.Controls.Add(this.rbbSettings);
            this.rbpSettings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rbpSettings.Location = new System.Drawing.Point(0, 55);
            this.langRes1.SetLRSable(this.rbpSettings, AlleVia.Common.LRSOption.No);
            this.rbpSettings.Name = "rbpSettings";
            this.rbpSettings.Padding = new System.Windows.Forms.Padding(3, 0, 3, 2);
            this.rbpSettings.Size = new System.Drawing.Size(816, 85);
            this.rbpSettings.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbpSettings.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbpSettings.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbpSettings.TabIndex = 2;
            this.rbpSettings.Visible = false;
            // 
            // rbbLayout
            // 
            this.rbbLayout.AutoOverflowEnabled = false;
            this.rbbLayout.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbLayout.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbLayout.BackgroundStyle.PaddingLeft = 12;
            this.rbbLayout.BackgroundStyle.PaddingRight = 12;
            this.rbbLayout.ContainerControlProcessDialogKey = true;
            this.rbbLayout.Dock = System.Windows.Forms.DockStyle.Left;
            this.rbbLayout.DragDropSupport = true;
            this.rbbLayout.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.swbShowPreview,
            this.swbShowProperties,
            this.swbHorizontalLayout});
            this.rbbLayout.ItemSpacing = 2;
            this.rbbLayout.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.rbbLayout.LicenseKey = "<DOTNETBAR-LICENSE-KEY>";
            this.rbbLayout.Location = new System.Drawing.Point(427, 0);
            this.langRes1.SetLRSable(this.rbbLayout, AlleVia.Common.LRSOption.Yes);
            this.rbbLayout.Name = "rbbLayout";
            this.rbbLayout.Size = new System.Drawing.Size(46, 83);
            this.rbbLayout.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rbbLayout.TabIndex = 26;
            this.rbbLayout.Text = "#Layout";
            this.rbbLayout.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbLayout.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            // 
            // swbShowPreview
            // 
            this.swbShowPreview.ButtonHeight = 20;
            this.swbShowPreview.ButtonWidth = 40;
            this.langRes1.SetLRSable(this.swbShowPreview, AlleVia.Common.LRSOption.Yes);
            this.swbShowPreview.Name = "swbShowPreview";
            this.swbShowPreview.OffText = "";
            this.swbShowPreview.OnText = "";
            this.swbShowPreview.SwitchWidth = 20;
            // 
            // swbShowProperties
            // 
            this.swbShowProperties.ButtonHeight = 20;
            this.swbShowProperties.ButtonWidth = 40;
            this.langRes1.SetLRSable(this.swbShowProperties, AlleVia.Common.LRSOption.Yes);
            this.swbShowProperties.Name = "swbShowProperties";
            this.swbShowProperties.OffText = "";
            this.swbShowProperties.OnText = "";
            this.swbShowProperties.SwitchWidth = 20;
            // 
            // swbHorizontalLayout
            // 
            this.swbHorizontalLayout.ButtonHeight = 20;
            this.swbHorizontalLayout.ButtonWidth = 40;
            this.langRes1.SetLRSable(this.swbHorizontalLayout, AlleVia.Common.LRSOption.Yes);
            this.swbHorizontalLayout.Name = "swbHorizontalLayout";
            this.swbHorizontalLayout.OffText = "";
            this.swbHorizontalLayout.OnText = "";
            this.swbHorizontalLayout.SwitchWidth = 20;
            // 
            // rbbCategoryView
            // 
            this.rbbCategoryView.AutoOverflowEnabled = true;
            this.rbbCategoryView.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbCategoryView.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbCategoryView.ContainerControlProcessDialogKey = true;
            this.rbbCategoryView.Dock = System.Windows.Forms.DockStyle.Left;
            this.rbbCategoryView.DragDropSupport = true;
            this.rbbCategoryView.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.catViewerSettings});
            this.rbbCategoryView.LicenseKey = "<DOTNETBAR-LICENSE-KEY>";
            this.rbbCategoryView.Location = new System.Drawing.Point(209, 0);
            this.langRes1.SetLRSable(this.rbbCategoryView, AlleVia.Common.LRSOption.Yes);
            this.rbbCategoryView.Name = "rbbCategoryView";
            this.rbbCategoryView.Size = new System.Drawing.Size(218, 83);
            this.rbbCategoryView.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rbbCategoryView.TabIndex = 25;
            this.rbbCategoryView.Text = "Category view";
            this.rbbCategoryView.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbCategoryView.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            // 
            // catViewerSettings
            // 
            this.catViewerSettings.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.langRes1.SetLRSable(this.catViewerSettings, AlleVia.Common.LRSOption.Custom);
            this.catViewerSettings.Name = "catViewerSettings";
            // 
            // rbbSettings
            // 
            this.rbbSettings.AutoOverflowEnabled = true;
            this.rbbSettings.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbSettings.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbSettings.ContainerControlProcessDialogKey = true;
            this.rbbSettings.Dock = System.Windows.Forms.DockStyle.Left;
            this.rbbSettings.DragDropSupport = true;
            this.rbbSettings.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnDocPropsToViewCol,
            this.btnDocPropsToViewRow,
            this.btnToolOptions});
            this.rbbSettings.LicenseKey = "<DOTNETBAR-LICENSE-KEY>";
            this.rbbSettings.Location = new System.Drawing.Point(3, 0);
            this.langRes1.SetLRSable(this.rbbSettings, AlleVia.Common.LRSOption.Yes);
            this.rbbSettings.Name = "rbbSettings";
            this.rbbSettings.Size = new System.Drawing.Size(206, 83);
            this.rbbSettings.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rbbSettings.TabIndex = 19;
            this.rbbSettings.Text = "#Settings";
            this.rbbSettings.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rbbSettings.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            // 
            // btnDocPropsToViewCol
            // 
            this.btnDocPropsToViewCol.Icon = ((System.Drawing.Icon)(resources.GetObject("btnDocPropsToViewCol.Icon")));
            this.btnDocPropsToViewCol.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnDocPropsToViewCol.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnDocPropsToViewCol, AlleVia.Common.LRSOption.Yes);
            this.btnDocPropsToViewCol.Name = "btnDocPropsToViewCol";
            this.btnDocPropsToViewCol.Text = "#Properties in lists";
            // 
            // btnDocPropsToViewRow
            // 
            this.btnDocPropsToViewRow.Icon = ((System.Drawing.Icon)(resources.GetObject("btnDocPropsToViewRow.Icon")));
            this.btnDocPropsToViewRow.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnDocPropsToViewRow.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnDocPropsToViewRow, AlleVia.Common.LRSOption.Yes);
            this.btnDocPropsToViewRow.Name = "btnDocPropsToViewRow";
            this.btnDocPropsToViewRow.Text = "#Properties in details";
            // 
            // btnToolOptions
            // 
            this.btnToolOptions.Icon = ((System.Drawing.Icon)(resources.GetObject("btnToolOptions.Icon")));
            this.btnToolOptions.ImageListSizeSelection = DevComponents.DotNetBar.eButtonImageListSelection.Medium;
            this.btnToolOptions.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.langRes1.SetLRSable(this.btnToolOptions, AlleVia.Common.LRSOption.Yes);
            this.btnToolOptions.Name = "btnToolOptions";
            this.btnToolOptions.Text = "#Other options";
            // 
            // rtabHome
            // 
            this.rtabHome.Checked = true;
            this.langRes1.SetLRSable(this.rtabHome, AlleVia.Common.LRSOption.Yes);
            this.rtabHome.Name = "rtabHome";
            this.rtabHome.Panel = this.rbpHome;
            this.rtabHome.Text = "#Home";
            // 
            // rtabSettings
            // 
            this.langRes1.SetLRSable(this.rtabSettings, AlleVia.Common.LRSOption.Yes);
            this.rtabSettings.Name = "rtabSettings";
            this.rtabSettings.Panel = this.rbpSettings;
            this.rtabSettings.Text = "#Settings";
            // 
            // mnuAppearance
            // 
            this.mnuAppearance.AutoExpandOnClick = true;
            this.mnuAppearance.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.mnuAppearance.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.mnuAppearance.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            this.langRes1.SetLRSable(this.mnuAppearance, AlleVia.Common.LRSOption.Yes);
            this.mnuAppearance.Name = "mnuAppearance";
            this.mnuAppearance.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnAppearance,
            this.btnHelpSwitch});
            this.mnuAppearance.Text = "Appearance";
            this.mnuAppearance.ToolTipText = "";
            // 
            // btnAppearance
            // 
            this.btnAppearance.CanCustomize = false;
            this.langRes1.SetLRSable(this.btnAppearance, AlleVia.Common.LRSOption.Yes);
            this.btnAppearance.Name = "btnAppearance";
            this.btnAppearance.Text = "Appearance";
            // 
            // btnHelpSwitch
            // 
            this.btnHelpSwitch.DoNotDisableShortcutWhenHooked = true;
            this.btnHelpSwitch.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.langRes1.SetLRSable(this.btnHelpSwitch, AlleVia.Common.LRSOption.Yes);
            this.btnHelpSwitch.Name = "btnHelpSwitch";
            this.btnHelpSwitch.Text = "buttonItem1";
            this.btnHelpSwitch.ToolTipText = "";
            // 
            // btnAbout
            // 
            this.btnAbout.AutoExpandOnClick = true;
            this.btnAbout.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnAbout.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.btnAbout.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            this.langRes1.SetLRSable(this.btnAbout, AlleVia.Common.LRSOption.Yes);
            this.btnAbout.Name = "btnAbout";
            this.btnAbout.Text = "About";
            this.btnAbout.Tooltip = "Open the window with version, copyright and licensing information";
            this.btnAbout.ToolTipText = "Open the window with version, copyright and licensing information";
            // 
            // btnHelp
            // 
            this.btnHelp.AutoExpandOnClick = true;
            this.btnHelp.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnHelp.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.btnHelp.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            this.langRes1.SetLRSable(this.btnHelp, AlleVia.Common.LRSOption.Yes);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.F1);
            this.btnHelp.Tooltip = "Open the help file";
            this.btnHelp.ToolTipText = "Open the help file";
            // 
            // ccPF
            // 
            this.ccPF.Controls.Add(this.pfc);
            this.ccPF.DisabledBackColor = System.Drawing.Color.Empty;
            this.ccPF.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ccPF.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.ccPF.Location = new System.Drawing.Point(5, 141);
            this.langRes1.SetLRSable(this.ccPF, AlleVia.Common.LRSOption.Yes);
            this.ccPF.MinSize = new System.Drawing.Size(25, 25);
            this.ccPF.Name = "ccPF";
            this.ccPF.Size = new System.Drawing.Size(816, 324);
            this.ccPF.TabIndex = 1;
            // 
            // pfc
            // 
            this.pfc.BackColor = System.Drawing.Color.Transparent;
            this.pfc.Cursor = System.Windows.Forms.Cursors.Default;
            this.pfc.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pfc.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.pfc.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.pfc, AlleVia.Common.LRSOption.Custom);
            this.pfc.Name = "pfc";
            this.pfc.Size = new System.Drawing.Size(816, 324);
            this.pfc.TabIndex = 3;
            this.pfc.VersionBranchesMode = AlleVia.SMAP.Controls.CatViewer.VersionBranchesModeEnum.Original;
            // 
            // PFForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.ClientSize = new System.Drawing.Size(826, 470);
            this.Controls.Add(this.ccPF);
            this.Controls.Add(this.ribbonMain);
            this.Controls.Add(this.paManageProps);
            this.HelpKeyword = "PartFinder_Overview.htm";
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.No);
            this.MinimumSize = new System.Drawing.Size(720, 360);
            this.Name = "PFForm";
            this.Text = "PartFinder";
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.paManageProps.ResumeLayout(false);
            this.paManageProps.PerformLayout();
            this.ribbonMain.ResumeLayout(false);
            this.ribbonMain.PerformLayout();
            this.rbpHome.ResumeLayout(false);
            this.rbbSearch.ResumeLayout(false);
            this.rbpSettings.ResumeLayout(false);
            this.rbbCategoryView.ResumeLayout(false);
            this.ccPF.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pfc)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
        #region Additional members
        /// <summary>
        /// The optional control docked under pfc; set it only through the ActionControl property so
        /// its Form and PFCore links stay consistent.
        /// </summary>
        protected ActionControl actCtr;
        public bool ExitAppOnClose = false;
        public bool AllowExternShow = true;

        // ---Manage PF toolbar and layout----------

        protected Control mToolbarControl = null;
        /// <summary>
        /// True while ChangeLayoutMode switches modes, so SaveMode does not store geometry under
        /// the new mode's key mid-switch.
        /// </summary>
        protected bool isModeChanging = false;
        /// <summary>
        /// Set by the first GetMode that actually reads or applies geometry; until then SaveMode
        /// stores nothing.
        /// </summary>
        protected bool isModeGet = false;

        public event EventHandler ActionControlChanged;
        public event DBDocument.DocumentCancelEventHandler BeforeDocumentSelected;
        public event EventHandler AfterDocumentSelected;
        public event CancelEventHandler BeforeQuery;
        public event EventHandler AfterQuery;
        protected AlleVia.SMAP.Controls.I_CategoryViewer_NEW actCatViewer;

        public ActionControl ActionControl
        {
            get { return actCtr; }
            set
            {
                // Compared before the swap so that re-assigning the same control does not raise
                // ActionControlChanged.
                bool bChanged = (actCtr != value);

                // The old control is unlinked from this form and pfc before the new one is linked.
                // With the same value, it is unlinked and relinked again.
                if (actCtr != null)
                {//setting null of the old one
                    actCtr.Form = null;
                    actCtr.PFCore = null;
                }

                actCtr = value;

                if (actCtr != null)
                {//link the new one
                    actCtr.Form = this;
                    actCtr.PFCore = pfc;
                }

                // Docks the new control right away if the form is visible; otherwise
                // OnVisibleChanged docks it when the form is shown.
                SetActCtr();

                if (bChanged)
                    OnActionControlChanged(new EventArgs());
            }
        }

        protected virtual void OnActionControlChanged(System.EventArgs e)
        {
            if (ActionControlChanged != null)
                ActionControlChanged(this, e);
        }

        /// <summary>
        /// Adds the documents specified to the current bookmarks
        /// INPUT: DBDocArray - docs to be added
        /// </summary>
        public void AddBookmarks(DBDocArray docs)
        {
            pfc.AddDocBookmarks(docs);
        }

        public void AddBookmarks(DBDocument[] docs)
        {
            pfc.AddDocBookmarks(docs);
        }

        /// <summary>
        /// Copies status, revision and version text from pfc.Document into the value labels; it is
        /// called on every pfc DocumentChanged event.
        /// </summary>
        protected void SetManagePanel()
        {
            lblStatus.Text = pfc.Document.DisplayStatus();
            lblRevision.Text = pfc.Document.DisplayRevision();
            lblVersion.Text = pfc.Document.DisplayVersion();
        }

        public Control ToolbarControl
        {
            get { return mToolbarControl; }
            set
            {
                mToolbarControl = value;
            }
        }

        /// <summary>
        /// Saves the current geometry under the old mode's key first, then switches pfc's mode and
        /// relayouts. isModeChanging keeps SaveMode from firing during the relayout.
        /// </summary>
        internal void ChangeLayoutMode(bool horizontal)
        {
            SaveMode();

            this.isModeChanging = true;
            if (horizontal)
                pfc.LayoutMode = PFCore.LayoutModeEnum.HORIZONTAL;
            else
                pfc.LayoutMode = PFCore.LayoutModeEnum.VERTICAL;

            SetLayoutMode();
            this.isModeChanging = false;
        }

        /// <summary>
        /// Stores the form geometry under the application name with a suffix of "." plus the layout
        /// mode name, for example ".HORIZONTAL", so each mode keeps its own window size.
        /// </summary>
        protected virtual void SaveMode()
        {
            if (this.isModeChanging||!isModeGet)
            {
                return;
            }
            FormSet.SaveSet(this, PFCore.AppName, "." + pfc.LayoutMode.ToString());
        }


        /// <summary>
        /// Does nothing until OnLoad has finished. Otherwise it applies saved geometry for the
        /// current mode, or the mode's default size centred on screen, and then that mode's minimum
        /// size.
        /// </summary>
        protected virtual void GetMode(bool doScale = false)
        {
            if (!IsLoaded)
            {
                return;
            }
            PFCore.LayoutModeEnum layout = pfc.LayoutMode;
            string mode = "." + layout.ToString();
            // MinimumSize is cleared first so a smaller saved size can be applied. For example,
            // when switching to the mode at index 1, the width may then drop below the 740-based
            // minimum of index 0 to the 340-based one.
            MinimumSize = Size.Empty;
            if (FormSet.SetExist(this, PFCore.AppName, mode))
            {
                FormSet.GetSet(this, PFCore.AppName, mode, doScale);
            }
            else
            {
                // Both size tables are indexed by the layout enum's integer value, so they must
                // have an entry for every mode.
                Size = modeDefSize[(int)layout];
                CenterToScreen();
            }
            MinimumSize = modeMinSize[(int)layout];
            isModeGet = true;
        }
        private void SetSwitches()
        {
            // pfc.ExecuteSwitches is cleared while the switch values are copied from pfc state,
            // then set again.
            pfc.ExecuteSwitches = false;
            swbHorizontalLayout.Value = pfc.LayoutMode == PFCore.LayoutModeEnum.HORIZONTAL;
            swbShowPreview.Value = pfc.PreviewVisible;
            swbShowProperties.Value = pfc.PropertiesVisible;
            pfc.ExecuteSwitches = true;
        }
        /// <summary>
        /// Shows or hides the toolbar for the mode, then lets pfc and the action control relayout,
        /// and finally reapplies saved geometry without scaling.
        /// </summary>
        protected virtual void SetLayoutMode()
        {
            SetToolbarVisible();

            if (pfc != null)
                pfc.SetLayoutMode();

            if (actCtr != null)
                actCtr.SetLayoutMode();

            GetMode(false);
        }

        public void OnCADRefresh()
        {
            // Requires an ActionControl to be set, since the call goes through the property
            // without a null check.
            this.ActionControl.OnCADRefresh();
        }

        protected virtual void OnShowAbout()
        {
            AlleVia.SMAP.Utilities.UIFactory.ShowAbout(this, PFCore.AppName, new AlleVia.SMAP.Base.Licensing.LicenseClient[] { PFCore.License }, null, null);
        }

        protected virtual void OnExit()
        {
            this.Close();
        }

        protected virtual void SetToolbarVisible()
        {
            // The user toolbar control is shown only in horizontal mode; paManageProps is hidden
            // in every mode.
            bool vis = pfc.LayoutMode == PFCore.LayoutModeEnum.HORIZONTAL;

            if (mToolbarControl != null)
            {
                mToolbarControl.Visible = vis;
            }
            paManageProps.Visible = false;
        }

        protected void OnDocumentChanged()
        {
            SetManagePanel();
        }

        private void pfc_AfterDocumentSelected(object sender, EventArgs e)
        {
            if (AfterDocumentSelected != null)
                AfterDocumentSelected(this, e);
        }

        /// <summary>
        /// The same args object is passed on, so a cancel set by this form's subscribers reaches
        /// pfc.
        /// </summary>
        private void pfc_BeforeDocumentSelected(object sender, DBDocument.DocumentCancelEventArgs e)
        {
            if (BeforeDocumentSelected != null)
                BeforeDocumentSelected(this, e);
        }

        private void pfc_BeforeQuery(object sender, CancelEventArgs e)
        {
            if (BeforeQuery != null)
                BeforeQuery(this, e);
        }

        private void pfc_AfterQuery(object sender, EventArgs e)
        {
            if (AfterQuery != null)
                AfterQuery(this, e);
        }

        private void pfc_DocumentChanged(object sender, EventArgs e)
        {
            OnDocumentChanged();
        }

        /// <summary>
        /// Runs only while visible. It removes the previously docked control from ccPF, docks the
        /// current one at the bottom, and records it in shownCtr. A null actCtr just removes the
        /// old control.
        /// </summary>
        protected void SetActCtr()
        {
                if (this.Visible && this.actCtr != shownCtr)
                {
                    if (ccPF.Controls.Contains(shownCtr))
                        ccPF.Controls.Remove(shownCtr);

                    if (actCtr != null)
                    {
                        actCtr.Dock = DockStyle.Bottom;
                        ccPF.Controls.Add(actCtr);
                    }

                    shownCtr = actCtr;
                }
        }
        public bool UseRecallLastStd
        {
            get
            {
                return pfc.UseRecallLastStd;
            }
            set
            {
                pfc.UseRecallLastStd = value;
            }
        }

        /// <summary>
        /// Read straight from the Checked state of pfc's options checkbox.
        /// </summary>
        public bool UseSimplifiedPlace
        {
            get
            {
                return pfc.PFCoreOptions.chkSimplify.Checked;
            }
        }

        public DBDocument SelectedDocument
        {
            get
            {
                return pfc.Document;
            }
        }

        public AlleVia.SMAP.Controls.I_DocumentListViewer ActiveDocumentViewer
        {
            get
            {
                return pfc.ActiveDocViewer;
            }
        }

        public PropertyStorage ColumnPropStorage
        {
            get
            {
                return pfc.ColumnPropStorage;
            }
        }

        /// <summary>
        /// The user can put his commands in main menu of PartFinder
        /// </summary>
        public C1.Win.C1Command.C1CommandLink UserMainMenu
        {
            get
            {
                return mUserMenuLink;
            }
            // Both branches dereference MainMenu, which returns null in this class, so a subclass
            // must override MainMenu before a non-null link is stored here.
            set
            {
                if (mUserMenuLink != null)
                {
                    MainMenu.CommandLinks.Remove(mUserMenuLink);
                }
                mUserMenuLink = value;
                if (value != null)
                {
                    MainMenu.CommandLinks.Add(value);
                }
            }
        }
        protected virtual C1.Win.C1Command.C1MainMenu MainMenu
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// The user can put his scaling toolbar in order to get the panel of the PartFinder scaled together with it
        /// </summary>
        public AlleVia.SMAP.Controls.OnceScalingToolbar UserToolBar
        {
            get
            {
                return mUserToolBar;
            }
            // With no current toolbar, only a non-null value is stored and added. Otherwise the
            // old toolbar is removed first, then the value is stored and added if it is not null.
            set
            {
                if (mUserToolBar == null)
                {
                    if (value != null)
                    {
                        mUserToolBar = value;
                        AddUserToolbar();
                    }
                }
                else
                {
                    RemoveUserToolbar();
                    mUserToolBar = value;
                    if (value != null)
                    {
                        AddUserToolbar();
                    }
                }
            }
        }


        /// <summary>
        /// Empty hook in this class; overrides attach mUserToolBar to their layout.
        /// </summary>
        protected virtual void AddUserToolbar()
        {

        }

        protected virtual void RemoveUserToolbar()
        {

        }
        #endregion
        public virtual bool IsLoaded
        {
            get
            {
                return this.mIsLoaded;
            }
        }
        #region Protected

        protected C1.Win.C1Command.C1CommandLink mUserMenuLink;
        protected AlleVia.SMAP.Controls.OnceScalingToolbar mUserToolBar;
        private bool mIsLoaded;
        protected bool IgnoreSEOnClose;
        /// <summary>
        /// Always false outside OnClosing; it only holds the hide-or-close decision while that
        /// method runs.
        /// </summary>
        private bool _isHidingFlag = false;
        protected Control shownCtr;
        protected bool allowScaling;
        protected bool mKeepMinimized;
        /// <summary>
        /// Set by Show(true) when the window is still minimized, so the first size or location
        /// change after restore reapplies saved geometry.
        /// </summary>
        private bool doGetSetAfterRestore;

        protected override void OnLoad(EventArgs e)
        {
            // Runs once per form. mIsLoaded is set only at the end, so the GetMode call inside
            // SetLayoutMode here returns early, and geometry is applied by the next GetSet.
            if (!mIsLoaded)
            {
                pfc.Init(this);

                helpProvider1.SetHelpKeyword(pfc.vnStdCats, "HTML/PartFinder/PartFinder_Visual_Navigation.htm");                
                helpProvider1.SetHelpNavigator(pfc.vnStdCats, HelpNavigator.Topic);
                helpProvider1.SetHelpKeyword(pfc.gbPart, "HTML/PartFinder/PartFinder_Selected_Part.htm");
                helpProvider1.SetHelpNavigator(pfc.gbPart, HelpNavigator.Topic);
                helpProvider1.SetHelpKeyword(pfc.cvStdCats, "HTML/PartFinder/PartFinder_Categories.htm");
                helpProvider1.SetHelpNavigator(pfc.cvStdCats, HelpNavigator.Topic);
                helpProvider1.SetHelpKeyword(pfc.clvStdCats, "HTML/PartFinder/PartFinder_Specifications.htm");
                helpProvider1.SetHelpNavigator(pfc.clvStdCats, HelpNavigator.Topic);
                helpProvider1.SetHelpKeyword(pfc.cvStdCatBms, "HTML/PartFinder/PartFinder_Bookmarks.htm");
                helpProvider1.SetHelpNavigator(pfc.cvStdCatBms, HelpNavigator.Topic);
                helpProvider1.SetHelpKeyword(pfc.dlvBookmarks, "HTML/PartFinder/PartFinder_Bookmarks.htm");
                helpProvider1.SetHelpNavigator(pfc.dlvBookmarks, HelpNavigator.Topic);
                helpProvider1.SetHelpKeyword(pfc.swcStdQueryCatBuilder, "HTML/PartFinder/PartFinder_Queries.htm");
                helpProvider1.SetHelpNavigator(pfc.swcStdQueryCatBuilder, HelpNavigator.Topic);
                helpProvider1.SetHelpKeyword(pfc.swbStdCatQuery, "HTML/PartFinder/PartFinder_Visual_Navigation.htm");
                helpProvider1.SetHelpNavigator(pfc.swbStdCatQuery, HelpNavigator.Topic);
                helpProvider1.SetHelpKeyword(pfc.ptvColForm, "HTML/PartFinder/PartFinder_Other_Options.htm");
                helpProvider1.SetHelpNavigator(pfc.ptvColForm, HelpNavigator.Topic);
                helpProvider1.SetHelpKeyword(pfc.ptvRowForm, "HTML/PartFinder/PartFinder_Other_Options.htm");
                helpProvider1.SetHelpNavigator(pfc.ptvRowForm, HelpNavigator.Topic);
                helpProvider1.SetHelpKeyword(pfc.VPMStdPartsControl, "HTML/PartFinder/PartFinder_Characteristics.htm");
                helpProvider1.SetHelpNavigator(pfc.VPMStdPartsControl, HelpNavigator.Topic);

                pfc.findManager = this.findManager;
                this.ribbonMain.AddCommandsShortcuts();
                // Lets the first real GetMode apply scaling; GetSet clears it after geometry has
                // been read.
                allowScaling = true;
                SetLayoutMode();

                this.mIsLoaded = true;
            }
            base.OnLoad(e);
        }

        /// <summary>
        /// Indexed by layout mode integer value. The base sizes are scaled once, when the type is
        /// initialized, by the screen ratios from Utils; modeDefSize below follows the same scheme.
        /// </summary>
        protected static Size[] modeMinSize = new Size[]{	new Size((int)(740 * Utils.GetScreenRatioX2()), (int)(360 * Utils.GetScreenRatioY2())),
															new Size((int)(340 * Utils.GetScreenRatioX2()), (int)(720 * Utils.GetScreenRatioY2())) };

        protected static Size[] modeDefSize = new Size[]{	new Size((int)(816 * Utils.GetScreenRatioX2()), (int)(565 * Utils.GetScreenRatioY2())),
														new Size((int)(340 * Utils.GetScreenRatioX2()), (int)(800 * Utils.GetScreenRatioY2())) };


        public enum WndMsgEnum : short
        {
            SHOW = 0x800,//sent by another instance of the same process - it alows it to restart this one
            /// <summary>
            /// Without an explicit value this member is SHOW plus one.
            /// </summary>
            CLOSE//sent from the installer for a fast emergency closing of the process (still slowly because Windows does not allow forced termination by another process)
        }

        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            switch (m.Msg)
            {
                case (int)WndMsgEnum.SHOW:
                {
                    // SHOW is handled only when Utils.IsMyMessage accepts the message.
                    // base.WndProc runs only in the default case, so messages with this number
                    // that are rejected are still consumed.
                    if (Utils.IsMyMessage(m))
                    {
                        if (AllowExternShow)
                        {
                            // A visible form only reapplies its saved geometry; a hidden one is
                            // made visible, which runs OnVisibleChanged.
                            if (this.Visible)
                            {
                                GetSet();
                            }
                            else
                            {
                                this.Visible = true;
                            }
                        }
                        else
                        {
                            AlleVia.SMAP.Base.Controls.MsgBox.Create().Show(LocalLRS.GetStr("strPFCannotBeLaunchedNow"), PFCore.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, (MessageBoxOptions)0x40000, null, HelpNavigator.Index);
                        }
                    }
                }
                break;
                case (int)WndMsgEnum.CLOSE:
                {
                    // IgnoreSEOnClose is true only while this Close call runs.
                    this.IgnoreSEOnClose = true;
                    this.Close();
                    this.IgnoreSEOnClose = false;
                }
                return;
                default:
                    base.WndProc(ref m);
                break;
            }
        }

        public bool IsRestoredWindow
        {
            get{
                return WindowState!=FormWindowState.Minimized;
            }
        }
        /// <summary>
        /// mKeepMinimized is true only while base.Show runs, so GetSet in OnVisibleChanged skips a
        /// minimized window. If the window is still minimized afterwards, doGetSetAfterRestore
        /// defers geometry restore to the first resize or move.
        /// </summary>
        protected internal void Show(bool keepMinimized)
        {
            this.mKeepMinimized = keepMinimized;
            base.Show();
            if (!keepMinimized)
            {
                GetSet();
                Utils.SetForegroundWindow(this.Handle);
            }
            doGetSetAfterRestore = keepMinimized && !IsRestoredWindow;
            this.mKeepMinimized = false;
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            base.OnClosing(e);
            //Minimize style
            _isHidingFlag = !_isHidingFlag && !this.ExitAppOnClose;
            e.Cancel = _isHidingFlag;
            if (_isHidingFlag)
            {
                this.Hide();
            }
            _isHidingFlag = false;
            //Actual closing

            if (!e.Cancel)
            {
                // The file name reserved through LicMode is released only when the form really
                // closes.
                PFCore.LicMode.UnreserveFileName();
            }

            // Geometry and form state are saved both when the form is hidden and when it closes.
            SaveMode();
            AlleVia.Common.UserInterfaces.Controls.FormExtension.SaveFormState(this, userSettings);
        }
        /// <summary>
        /// Skipped while Show(true) keeps a minimized window. After GetMode has read settings once,
        /// isModeGet is true, so allowScaling turns false and later calls restore without scaling.
        /// </summary>
        protected void GetSet()
        {
            if (mKeepMinimized && !IsRestoredWindow)
                return;
            GetMode(this.allowScaling);
            this.allowScaling = !this.isModeGet;
        }
        protected override void OnSizeChanged(EventArgs e)
        {
            OnSizeLocChanged();
            base.OnSizeChanged(e);
        }
        protected override void OnLocationChanged(EventArgs e)
        {
            OnSizeLocChanged();
            base.OnLocationChanged(e);
        }
        protected override void OnVisibleChanged(EventArgs e)
        {
            // When the form is shown, switches and tray icon are updated first, then geometry, the
            // docked action control and pfc's command states.
            if (Visible)
            {
                SetSwitches();
                niPF.Visible = false;

                GetSet();
                SetActCtr();
                pfc.ValidateCommands();
                if (IsRestoredWindow)
                    this.Activate();
            }
            else
            {
                RemoveSizeLocChangedHandlers();
                SaveMode();
                // The tray icon appears only when the form has loaded and closing means hiding, so
                // it is the way back to the form.
                niPF.Visible = mIsLoaded && !ExitAppOnClose;
            }
            base.OnVisibleChanged(e);
        }
        /// <summary>
        /// Guards OnSizeLocChanged against re-entry, since GetSet and the Size assignment there
        /// raise size and location changes themselves.
        /// </summary>
        bool static_OnSizeLocChanged_isChanging = false;
        private void OnSizeLocChanged()
        {
            // Acts once, on the first size or location change after a deferred restore, and only
            // when the window is no longer minimized.
            if (static_OnSizeLocChanged_isChanging || (!doGetSetAfterRestore) || (!IsRestoredWindow))
            {
                return;
            }
            static_OnSizeLocChanged_isChanging = true;
            doGetSetAfterRestore = false;
            GetSet();
            // Reapplies the last size recorded while not minimized, after GetSet has restored
            // saved geometry.
            if (!lastNotMinSize.IsEmpty)
            {
                Size = lastNotMinSize;
            }
            static_OnSizeLocChanged_isChanging = false;
        }
        /// <summary>To prevent minimize state in settings files.</summary>
        private Size lastNotMinSize = Size.Empty;
        /// <summary>
        /// Records the size only when the window is not minimized, so a minimized size is never
        /// kept.
        /// </summary>
        private void PFForm_SizeLocChanged(object sender, EventArgs e)
        {
            if (IsRestoredWindow)
                lastNotMinSize = Size;
        }

        private void RemoveSizeLocChangedHandlers()
        {
            this.SizeChanged -= PFForm_SizeLocChanged;
            this.LocationChanged -= PFForm_SizeLocChanged;
        }

        #endregion
        /// <summary>
        /// Runs langRes1 again with CallInEndInit on, so its EndInit applies localized texts to the
        /// registered controls.
        /// </summary>
        public override void Localize(AlleVia.Common.ILRS Lrs)
        {
            langRes1.CallInEndInit = true;
            langRes1.EndInit();
        }

        private void switch_Click_Handler(object sender, EventArgs e)
        {
            ((DevComponents.DotNetBar.SwitchButtonItem)sender).Value = !((DevComponents.DotNetBar.SwitchButtonItem)sender).Value;
        }
        internal void UpdateBookmarkCommands()
        {
        }

        private void niPF_DoubleClick(object sender, EventArgs e)
        {
            this.Show();
        }

        private void cmNIPF_Popup(object sender, EventArgs e)
        {
            // The tray Close item is shown only when closing the form hides it, because otherwise
            // the normal close already exits.
            miClosePF.Visible=!this.ExitAppOnClose;
        }

        private void miShowPF_Click(object sender, EventArgs e)
        {
            this.Show();
        }

        private void miClosePF_Click(object sender, EventArgs e)
        {
            // The flag is set before Close so OnClosing does not cancel; it stays true afterwards.
            ExitAppOnClose=true;
            this.Close();
        }

    }

}
