namespace AlleVia.Common.UserInterfaces.Administrator
{
   partial class MainForm
   {
      private System.ComponentModel.IContainer components;
      private DevComponents.DotNetBar.SuperTabControl tctPanels;
      private DevComponents.DotNetBar.DockSite dockSite10;
      private DevComponents.DotNetBar.DockSite dockSite9;
      private DevComponents.DotNetBar.StyleManager styleManager;
      private DevComponents.DotNetBar.DotNetBarManager dotNetBarManager;
      private DevComponents.DotNetBar.DockSite dockSite4;
      private DevComponents.DotNetBar.DockSite dockSite1;
      private DevComponents.DotNetBar.DockSite dockSite2;
      private DevComponents.DotNetBar.DockSite dockSite3;
      private DevComponents.DotNetBar.DockSite dockSite5;
      private DevComponents.DotNetBar.DockSite dockSite6;
      private DevComponents.DotNetBar.DockSite dockSite7;
      private DevComponents.DotNetBar.DockSite dockSite8;
      private LangRes langRes;
      private AlleVia.Common.UserInterfaces.Controls.RibbonMainC ctrlRibbMain;
      private DevComponents.DotNetBar.ButtonItem btnHelp;
      private DevComponents.DotNetBar.ButtonItem btnAbout;
      private DevComponents.DotNetBar.Bar barInfo;
      private DevComponents.DotNetBar.LabelItem lblInfo;
      private AlleVia.Common.UserInterfaces.DotNetBar.StyleOptionButton btnOptions;

      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      #region Windows Form Designer generated code

      private void InitializeComponent()
      {
         this.components = new System.ComponentModel.Container();
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
         this.tctPanels = new DevComponents.DotNetBar.SuperTabControl();
         this.dockSite9 = new DevComponents.DotNetBar.DockSite();
         this.dockSite10 = new DevComponents.DotNetBar.DockSite();
         this.styleManager = new DevComponents.DotNetBar.StyleManager(this.components);
         this.dotNetBarManager = new DevComponents.DotNetBar.DotNetBarManager(this.components);
         this.dockSite4 = new DevComponents.DotNetBar.DockSite();
         this.dockSite1 = new DevComponents.DotNetBar.DockSite();
         this.dockSite2 = new DevComponents.DotNetBar.DockSite();
         this.dockSite8 = new DevComponents.DotNetBar.DockSite();
         this.dockSite5 = new DevComponents.DotNetBar.DockSite();
         this.dockSite6 = new DevComponents.DotNetBar.DockSite();
         this.dockSite7 = new DevComponents.DotNetBar.DockSite();
         this.dockSite3 = new DevComponents.DotNetBar.DockSite();
         this.langRes = new LangRes(this.components);
         this.ctrlRibbMain = new AlleVia.Common.UserInterfaces.Controls.RibbonMainC();
         this.btnOptions = new AlleVia.Common.UserInterfaces.DotNetBar.StyleOptionButton();
         this.btnAbout = new DevComponents.DotNetBar.ButtonItem();
         this.btnHelp = new DevComponents.DotNetBar.ButtonItem();
         this.barInfo = new DevComponents.DotNetBar.Bar();
         this.lblInfo = new DevComponents.DotNetBar.LabelItem();
         ((System.ComponentModel.ISupportInitialize)(this.tctPanels)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.langRes)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.barInfo)).BeginInit();
         this.SuspendLayout();
         // 
         // tctPanels
         // 
         this.tctPanels.BackColor = System.Drawing.SystemColors.Control;
         this.tctPanels.ControlBox.CloseBox.Name = "";
         this.tctPanels.ControlBox.MenuBox.Name = "";
         this.tctPanels.ControlBox.Name = "";
         this.tctPanels.ControlBox.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.tctPanels.ControlBox.MenuBox,
            this.tctPanels.ControlBox.CloseBox});
         this.tctPanels.Dock = System.Windows.Forms.DockStyle.Fill;
         this.tctPanels.Location = new System.Drawing.Point(5, 53);
         this.langRes.SetLRSable(this.tctPanels, LRSOption.Enabled);
         this.tctPanels.Name = "tctPanels";
         this.tctPanels.Padding = new System.Windows.Forms.Padding(16);
         this.tctPanels.ReorderTabsEnabled = false;
         this.tctPanels.SelectedTabFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
         this.tctPanels.SelectedTabIndex = -1;
         this.tctPanels.Size = new System.Drawing.Size(904, 439);
         this.tctPanels.TabAlignment = DevComponents.DotNetBar.eTabStripAlignment.Top;
         this.tctPanels.TabFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
         this.tctPanels.TabIndex = 0;
         this.tctPanels.Text = "superTabControl1";
         this.tctPanels.SelectedTabChanging += new System.EventHandler<DevComponents.DotNetBar.SuperTabStripSelectedTabChangingEventArgs>(this.tctPanels_SelectedTabChanging);
         this.tctPanels.SelectedTabChanged += new System.EventHandler<DevComponents.DotNetBar.SuperTabStripSelectedTabChangedEventArgs>(this.tctPanels_SelectedTabChanged);
         // 
         // dockSite9
         // 
         this.dockSite9.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
         this.dockSite9.Location = new System.Drawing.Point(0, 0);
         this.langRes.SetLRSable(this.dockSite9, LRSOption.Enabled);
         this.dockSite9.Name = "dockSite9";
         this.dockSite9.Size = new System.Drawing.Size(0, 0);
         this.dockSite9.TabIndex = 0;
         this.dockSite9.TabStop = false;
         // 
         // dockSite10
         // 
         this.dockSite10.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
         this.dockSite10.Location = new System.Drawing.Point(0, 0);
         this.langRes.SetLRSable(this.dockSite10, LRSOption.Enabled);
         this.dockSite10.Name = "dockSite10";
         this.dockSite10.Size = new System.Drawing.Size(0, 0);
         this.dockSite10.TabIndex = 1;
         this.dockSite10.TabStop = false;
         // 
         // styleManager
         // 
         this.langRes.SetLRSable(this.styleManager, LRSOption.Enabled);
         this.styleManager.ManagerStyle = DevComponents.DotNetBar.eStyle.OfficeMobile2014;
         this.styleManager.MetroColorParameters = new DevComponents.DotNetBar.Metro.ColorTables.MetroColorGeneratorParameters(System.Drawing.Color.White, System.Drawing.Color.FromArgb(255, 163, 26));
         // 
         // dotNetBarManager
         // 
         this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.F1);
         this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlC);
         this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlA);
         this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV);
         this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlX);
         this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlZ);
         this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlY);
         this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Del);
         this.dotNetBarManager.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Ins);
         this.dotNetBarManager.BottomDockSite = this.dockSite4;
         this.dotNetBarManager.EnableFullSizeDock = false;
         this.dotNetBarManager.LeftDockSite = this.dockSite1;
         this.dotNetBarManager.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
         this.langRes.SetLRSable(this.dotNetBarManager, LRSOption.Enabled);
         this.dotNetBarManager.ParentForm = this;
         this.dotNetBarManager.RightDockSite = this.dockSite2;
         this.dotNetBarManager.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
         this.dotNetBarManager.ToolbarBottomDockSite = this.dockSite8;
         this.dotNetBarManager.ToolbarLeftDockSite = this.dockSite5;
         this.dotNetBarManager.ToolbarRightDockSite = this.dockSite6;
         this.dotNetBarManager.ToolbarTopDockSite = this.dockSite7;
         this.dotNetBarManager.TopDockSite = this.dockSite3;
         // 
         // dockSite4
         // 
         this.dockSite4.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
         this.dockSite4.Dock = System.Windows.Forms.DockStyle.Bottom;
         this.dockSite4.DocumentDockContainer = new DevComponents.DotNetBar.DocumentDockContainer();
         this.dockSite4.Location = new System.Drawing.Point(5, 514);
         this.langRes.SetLRSable(this.dockSite4, LRSOption.Enabled);
         this.dockSite4.Name = "dockSite4";
         this.dockSite4.Size = new System.Drawing.Size(904, 0);
         this.dockSite4.TabIndex = 5;
         this.dockSite4.TabStop = false;
         // 
         // dockSite1
         // 
         this.dockSite1.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
         this.dockSite1.Dock = System.Windows.Forms.DockStyle.Left;
         this.dockSite1.DocumentDockContainer = new DevComponents.DotNetBar.DocumentDockContainer();
         this.dockSite1.Location = new System.Drawing.Point(5, 1);
         this.langRes.SetLRSable(this.dockSite1, LRSOption.Enabled);
         this.dockSite1.Name = "dockSite1";
         this.dockSite1.Size = new System.Drawing.Size(0, 513);
         this.dockSite1.TabIndex = 2;
         this.dockSite1.TabStop = false;
         // 
         // dockSite2
         // 
         this.dockSite2.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
         this.dockSite2.Dock = System.Windows.Forms.DockStyle.Right;
         this.dockSite2.DocumentDockContainer = new DevComponents.DotNetBar.DocumentDockContainer();
         this.dockSite2.Location = new System.Drawing.Point(909, 1);
         this.langRes.SetLRSable(this.dockSite2, LRSOption.Enabled);
         this.dockSite2.Name = "dockSite2";
         this.dockSite2.Size = new System.Drawing.Size(0, 513);
         this.dockSite2.TabIndex = 3;
         this.dockSite2.TabStop = false;
         // 
         // dockSite8
         // 
         this.dockSite8.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
         this.dockSite8.Dock = System.Windows.Forms.DockStyle.Bottom;
         this.dockSite8.Location = new System.Drawing.Point(5, 514);
         this.langRes.SetLRSable(this.dockSite8, LRSOption.Enabled);
         this.dockSite8.Name = "dockSite8";
         this.dockSite8.Size = new System.Drawing.Size(904, 0);
         this.dockSite8.TabIndex = 9;
         this.dockSite8.TabStop = false;
         // 
         // dockSite5
         // 
         this.dockSite5.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
         this.dockSite5.Dock = System.Windows.Forms.DockStyle.Left;
         this.dockSite5.Location = new System.Drawing.Point(5, 1);
         this.langRes.SetLRSable(this.dockSite5, LRSOption.Enabled);
         this.dockSite5.Name = "dockSite5";
         this.dockSite5.Size = new System.Drawing.Size(0, 513);
         this.dockSite5.TabIndex = 6;
         this.dockSite5.TabStop = false;
         // 
         // dockSite6
         // 
         this.dockSite6.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
         this.dockSite6.Dock = System.Windows.Forms.DockStyle.Right;
         this.dockSite6.Location = new System.Drawing.Point(909, 1);
         this.langRes.SetLRSable(this.dockSite6, LRSOption.Enabled);
         this.dockSite6.Name = "dockSite6";
         this.dockSite6.Size = new System.Drawing.Size(0, 513);
         this.dockSite6.TabIndex = 7;
         this.dockSite6.TabStop = false;
         // 
         // dockSite7
         // 
         this.dockSite7.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
         this.dockSite7.Dock = System.Windows.Forms.DockStyle.Top;
         this.dockSite7.Location = new System.Drawing.Point(5, 1);
         this.langRes.SetLRSable(this.dockSite7, LRSOption.Enabled);
         this.dockSite7.Name = "dockSite7";
         this.dockSite7.Size = new System.Drawing.Size(904, 0);
         this.dockSite7.TabIndex = 8;
         this.dockSite7.TabStop = false;
         // 
         // dockSite3
         // 
         this.dockSite3.AccessibleRole = System.Windows.Forms.AccessibleRole.Window;
         this.dockSite3.Dock = System.Windows.Forms.DockStyle.Top;
         this.dockSite3.DocumentDockContainer = new DevComponents.DotNetBar.DocumentDockContainer();
         this.dockSite3.Location = new System.Drawing.Point(5, 1);
         this.langRes.SetLRSable(this.dockSite3, LRSOption.Enabled);
         this.dockSite3.Name = "dockSite3";
         this.dockSite3.Size = new System.Drawing.Size(904, 0);
         this.dockSite3.TabIndex = 4;
         this.dockSite3.TabStop = false;
         // 
         // langRes
         // 
         this.langRes.ControlClass = "Administrator";
         this.langRes.Namespace = "AlleVia.Common.UserInterfaces";
         this.langRes.Parent = this;
         // 
         // ctrlRibbMain
         // 
         this.ctrlRibbMain.BackColor = System.Drawing.SystemColors.Control;
         this.ctrlRibbMain.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
         this.ctrlRibbMain.CanCustomize = false;
         this.ctrlRibbMain.CaptionVisible = true;
         this.ctrlRibbMain.Dock = System.Windows.Forms.DockStyle.Top;
         this.ctrlRibbMain.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnOptions,
            this.btnAbout,
            this.btnHelp});
         this.ctrlRibbMain.KeyTipsFont = new System.Drawing.Font("Tahoma", 7F);
         this.ctrlRibbMain.Location = new System.Drawing.Point(5, 1);
         this.langRes.SetLRSable(this.ctrlRibbMain, LRSOption.Enabled);
         this.ctrlRibbMain.Name = "ctrlRibbMain";
         this.ctrlRibbMain.Padding = new System.Windows.Forms.Padding(0, 0, 0, 3);
         this.ctrlRibbMain.Size = new System.Drawing.Size(904, 52);
         this.ctrlRibbMain.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
         this.ctrlRibbMain.SystemText.MaximizeRibbonText = "&Maximize the Ribbon";
         this.ctrlRibbMain.SystemText.MinimizeRibbonText = "Mi&nimize the Ribbon";
         this.ctrlRibbMain.SystemText.QatAddItemText = "&Add to Quick Access Toolbar";
         this.ctrlRibbMain.SystemText.QatCustomizeMenuLabel = "<b>Customize Quick Access Toolbar</b>";
         this.ctrlRibbMain.SystemText.QatCustomizeText = "&Customize Quick Access Toolbar...";
         this.ctrlRibbMain.SystemText.QatDialogAddButton = "&Add >>";
         this.ctrlRibbMain.SystemText.QatDialogCancelButton = "Cancel";
         this.ctrlRibbMain.SystemText.QatDialogCaption = "Customize Quick Access Toolbar";
         this.ctrlRibbMain.SystemText.QatDialogCategoriesLabel = "&Choose commands from:";
         this.ctrlRibbMain.SystemText.QatDialogOkButton = "OK";
         this.ctrlRibbMain.SystemText.QatDialogPlacementCheckbox = "&Place Quick Access Toolbar below the Ribbon";
         this.ctrlRibbMain.SystemText.QatDialogRemoveButton = "&Remove";
         this.ctrlRibbMain.SystemText.QatPlaceAboveRibbonText = "&Place Quick Access Toolbar above the Ribbon";
         this.ctrlRibbMain.SystemText.QatPlaceBelowRibbonText = "&Place Quick Access Toolbar below the Ribbon";
         this.ctrlRibbMain.SystemText.QatRemoveItemText = "&Remove from Quick Access Toolbar";
         this.ctrlRibbMain.TabGroupHeight = 14;
         this.ctrlRibbMain.TabIndex = 1;
         this.ctrlRibbMain.Text = "ribbonControl1";
         // 
         // btnOptions
         // 
         this.btnOptions.AutoExpandOnClick = true;
         this.btnOptions.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
         this.btnOptions.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
         this.langRes.SetLRSable(this.btnOptions, LRSOption.Enabled);
         this.btnOptions.Name = "btnOptions";
         this.btnOptions.Text = "Options";
         // 
         // btnAbout
         // 
         this.btnAbout.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
         this.btnAbout.Icon = ((System.Drawing.Icon)(resources.GetObject("btnAbout.Icon")));
         this.btnAbout.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
         this.langRes.SetLRSable(this.btnAbout, LRSOption.Enabled);
         this.btnAbout.Name = "btnAbout";
         this.btnAbout.Text = "About";
         this.btnAbout.Tooltip = "About Smap3D Administrator application";
         this.btnAbout.Click += new System.EventHandler(this.OnAboutButtonClick);
         // 
         // btnHelp
         // 
         this.btnHelp.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
         this.btnHelp.Icon = ((System.Drawing.Icon)(resources.GetObject("btnHelp.Icon")));
         this.btnHelp.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
         this.langRes.SetLRSable(this.btnHelp, LRSOption.Enabled);
         this.btnHelp.Name = "btnHelp";
         this.btnHelp.Text = "Help";
         this.btnHelp.Tooltip = "Show help documentation";
         this.btnHelp.Click += new System.EventHandler(this.OnHelpButtonClick);
         // 
         // barInfo
         // 
         this.barInfo.AccessibleDescription = "DotNetBar Bar (barInfo)";
         this.barInfo.AccessibleName = "DotNetBar Bar";
         this.barInfo.AccessibleRole = System.Windows.Forms.AccessibleRole.StatusBar;
         this.barInfo.BarType = DevComponents.DotNetBar.eBarType.StatusBar;
         this.barInfo.Dock = System.Windows.Forms.DockStyle.Bottom;
         this.barInfo.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
         this.barInfo.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.ResizeHandle;
         this.barInfo.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.lblInfo});
         this.barInfo.Location = new System.Drawing.Point(5, 492);
         this.langRes.SetLRSable(this.barInfo, LRSOption.Enabled);
         this.barInfo.Name = "barInfo";
         this.barInfo.RoundCorners = false;
         this.barInfo.Size = new System.Drawing.Size(904, 22);
         this.barInfo.Stretch = true;
         this.barInfo.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
         this.barInfo.TabIndex = 1;
         this.barInfo.TabStop = false;
         this.barInfo.Text = "Info";
         // 
         // lblInfo
         // 
         this.langRes.SetLRSable(this.lblInfo, LRSOption.Enabled);
         this.lblInfo.Name = "lblInfo";
         this.lblInfo.PaddingBottom = 2;
         this.lblInfo.PaddingLeft = 8;
         this.lblInfo.PaddingRight = 8;
         this.lblInfo.PaddingTop = 2;
         this.lblInfo.Text = "Application info";
         // 
         // MainForm
         // 
         this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
         this.ClientSize = new System.Drawing.Size(920, 600);
         this.Controls.Add(this.tctPanels);
         this.Controls.Add(this.barInfo);
         this.Controls.Add(this.ctrlRibbMain);
         this.Controls.Add(this.dockSite2);
         this.Controls.Add(this.dockSite1);
         this.Controls.Add(this.dockSite10);
         this.Controls.Add(this.dockSite3);
         this.Controls.Add(this.dockSite4);
         this.Controls.Add(this.dockSite5);
         this.Controls.Add(this.dockSite6);
         this.Controls.Add(this.dockSite7);
         this.Controls.Add(this.dockSite8);
         this.EnableGlass = false;
         this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
         this.langRes.SetLRSable(this, LRSOption.Enabled);
         this.Name = "MainForm";
         this.Text = "## Smap3D Administrator";
         this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Smap3DAdministrator_FormClosing);
         this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.MainForm_FormClosed);
         this.Load += new System.EventHandler(this.Smap3DAdministrator_Load);
         ((System.ComponentModel.ISupportInitialize)(this.tctPanels)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.langRes)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.barInfo)).EndInit();
         this.ResumeLayout(false);
      }

      #endregion
   }
}
