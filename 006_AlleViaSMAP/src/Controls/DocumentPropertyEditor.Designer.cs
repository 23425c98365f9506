namespace AlleVia.SMAP.Controls {
    
    
    /// <summary>
    ///Контrол, представляющий диалог для отображения и редактирования свойст документа
    ///</summary>
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public class DocumentPropertyEditor : AlleVia.Common.UserInterfaces.Controls.FormC {
        /// <summary>
        ///Свойства для построения Ibit-объекта обновления свойств Ibit-документа
        ///</summary>
        public static string UpdateOrganizerFlagPropName = "OrganizerDraft";

        /// <summary>
        ///Свойства для построения Ibit-объекта замены свойств Ibit-документа
        ///</summary>
        public static string ReplaceOrganizerFlagPropName = "OrganizerConfig";

        protected static string[] sysPropNames = new string[] { UpdateOrganizerFlagPropName, ReplaceOrganizerFlagPropName, "MaterialUpdate" };

        /// <summary>
        /// Определяет, обновлять ли наименование и материал раскройки (расчетной детали для низкоуровневых). <seealso cref="CoreWIndows.DBDocument.MaterialUpdate"/>
        /// </summary>
        protected System.Windows.Forms.CheckState chkUpdateMaterial = System.Windows.Forms.CheckState.Indeterminate;

        protected System.Windows.Forms.IWin32Window mDialogParent;

        [System.Diagnostics.DebuggerNonUserCode()]
        static DocumentPropertyEditor() {
            System.Array.Sort(sysPropNames);
        }

        public DocumentPropertyEditor() : base() {

            //Этот вызов является обязательным для конструктора.
            this.InitializeComponent();
            this.mDialogParent = this;

            if (!this.DesignMode) {

                const string helpTopicName = "DBAdmin";
                var hs = AlleVia.SMAP.Base.Settings.CreateHelpSettings(helpTopicName, this.HelpProvider1.GetHelpKeyword(this));
                this.Initialize(AlleVia.SMAP.Base.LocalLRS.CreateILRSx(), AlleVia.SMAP.Base.BaseSettings.SettingsManagerRoaming, hs);

                this.btnHelp.Image = AlleVia.SMAP.Base.Resources._16_Help.ToBitmap();
                this.btnHelp.Tooltip = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "btnHelp.Tooltip", "#Help tooltip"];
                this.btnHelp.Click += (sender, e) => {
                    System.Windows.Forms.Help.ShowHelp(this, HelpNamespace, HelpKeyword);
                };

                dlvList.MarkedCells = ercControls.FoundCells;

                this.btnUndo.Tooltip = AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "dpeBtnUndo", "#"];
                this.dlvList.ExtraExportableColumns = new string[0] { };
                this.dlvList.HidePropClasses = new AlleVia.Common.Streams.PROP_CLASS[0] { };
            }

            this.dlvList.GridColSet += new C1.Win.C1FlexGrid.RowColEventHandler(this.dlvList_GridColSet);
            this.dlvList.GridSet += new System.EventHandler(this.dlvList_GridSet);
            this.dlvList.AfterSort += new C1.Win.C1FlexGrid.SortColEventHandler(this.dlvList_AfterSort);
            this.btnUndo.Click += new System.EventHandler(this.btnUndo_Click);
        }

        [System.ComponentModel.DefaultValue(typeof(AlleVia.SMAP.Base.I_Report_NEW), null)]
        public AlleVia.SMAP.Base.I_Report_NEW DataSource {
            get {
                return dlvList.DataSource_NEW;
            }
            set {
                dlvList.DataSource_NEW = value;
            }
        }

        /// <summary>
        /// Родительское окно для Диалога (DevComponents.DotNetBAr.BaseItem).ShowPopup
        /// </summary>
        public System.Windows.Forms.IWin32Window DialogParent {
            get {
                return mDialogParent;
            }
            set {
                mDialogParent = value;
            }
        }

        /// <summary>
        /// Определяет, обновлять ли наименование и материал раскройки (расчетной детали для низкоуровневых). <seealso cref="CoreWIndows.DBDocument.MaterialUpdate"/>
        /// </summary>
        [System.ComponentModel.DefaultValue(System.Windows.Forms.CheckState.Indeterminate)]
        public System.Windows.Forms.CheckState ForceMaterialUpdate {
            get {
                return chkUpdateMaterial;
            }
            set {
                chkUpdateMaterial = value;
            }
        }

        public bool UpdateMaterialOnOpen(string filePath) {
            return true;
        }

        public void SortDocsByList(System.Collections.Generic.IList<int> lIDs) {
            dlvList.SortByList(lIDs);
            SetRowAllowance();
        }

        public event AlleVia.SMAP.Document.DBDocument.DocumentCancelEventHandler AllowDocumentEdit;

        protected override void OnLoad(System.EventArgs e) {
            base.OnLoad(e);
        }

        protected override void OnClosing(System.ComponentModel.CancelEventArgs e) {
            base.OnClosing(e);
        }

        protected virtual void OnAllowDocumentEdit(AlleVia.SMAP.Document.DBDocument.DocumentCancelEventArgs e) {
            if (this.AllowDocumentEdit != null)
                this.AllowDocumentEdit(this, e);
        }

        protected void SetRowAllowance() {
            var idIndex = this.dlvList.Cols[this.dlvList.IDColumnName].Index;
            for (var i = this.dlvList.Rows.Fixed; i <= this.dlvList.Rows.Count - 1; i++) {
                var row = this.dlvList.Rows[i];
                var e = new AlleVia.SMAP.Document.DBDocument.DocumentCancelEventArgs((AlleVia.SMAP.Document.DBDocument)((AlleVia.SMAP.Base.I_DocEnumerable)this.DataSource.DataSource)[System.Convert.ToInt32(dlvList[i, idIndex])]);
                this.OnAllowDocumentEdit(e);
                row.AllowEditing = !e.Cancel;
            }
        }

        protected bool IsPropEditable(AlleVia.SMAP.Base.I_Property prop) {
            return (object)prop != null;
        }

        private void btnUndo_Click(object sender, System.EventArgs e) {
            dlvList.UndoAllChanges();
        }

        private void dlvList_GridColSet(object sender, C1.Win.C1FlexGrid.RowColEventArgs e) {
            var c = this.dlvList.Cols[e.Col];
            var isSysProp = c.Name.ToUpper().StartsWith("DOC_");
            c.AllowEditing = !isSysProp && this.IsPropEditable(AlleVia.SMAP.Document.DBCache.Properties[BasePropView.GetPropID(c)]);
            c.AllowDragging = !isSysProp;
        }

        private void dlvList_GridSet(object sender, System.EventArgs e) {
            this.SetRowAllowance();
        }

        private void dlvList_AfterSort(object sender, C1.Win.C1FlexGrid.SortColEventArgs e) {
            this.SetRowAllowance();
        }

        private void chkAllowSMAPManagEdit_CheckedChanged(object sender, System.EventArgs e) {

            this.dlvList.SetGrid();
        }

        public override void Localize(AlleVia.Common.ILRS Lrs) {

            this.langRes1.CallInEndInit = true;
            this.langRes1.EndInit();
        }

        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing) {
            if (disposing && this.components != null) {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        //Требуется для конструктора форм Windows Form Designer
        private System.ComponentModel.IContainer components;

        internal EditReportControl ercControls;
        internal AlleVia.SMAP.Controls.Visibility.ContainerControl ccButtons;
        internal AlleVia.SMAP.Controls.Visibility.ContainerControl ccList;
        internal AlleVia.SMAP.Controls.DocumentListView dlvList;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnCommit;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnUndo;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnCancel;
        internal AlleVia.SMAP.Base.Controls.ToolTip.CheckBox chkAllowSMAPManagEdit;
        internal System.Windows.Forms.HelpProvider HelpProvider1;
        internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC pnlMain;
        internal AlleVia.Common.UserInterfaces.Controls.RibbonMainC RibbonMainC1;
        private AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC btnHelp;
        protected AlleVia.Common.LangRes langRes1;

        //Примечание: следующая процедура является обязательной для конструктора форм Windows Form Designer
        //Для ее изменения используйте конструктор форм Windows Form.  
        //Не изменяйте ее в редакторе исходного кода.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            this.langRes1 = new AlleVia.Common.LangRes(this.components);
            this.ercControls = new AlleVia.SMAP.Controls.EditReportControl();
            this.dlvList = new AlleVia.SMAP.Controls.DocumentListView();
            this.ccButtons = new AlleVia.SMAP.Controls.Visibility.ContainerControl();
            this.chkAllowSMAPManagEdit = new AlleVia.SMAP.Base.Controls.ToolTip.CheckBox();
            this.btnUndo = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.btnCancel = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.btnCommit = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.ccList = new AlleVia.SMAP.Controls.Visibility.ContainerControl();
            this.HelpProvider1 = new System.Windows.Forms.HelpProvider();
            this.pnlMain = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
            this.RibbonMainC1 = new AlleVia.Common.UserInterfaces.Controls.RibbonMainC();
            this.btnHelp = new AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dlvList)).BeginInit();
            this.ccButtons.SuspendLayout();
            this.ccList.SuspendLayout();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.SetLRSable(this.vlValidator, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Properties)));
            this.langRes1.ControlClass = "DocumentPropertyEditor";
            this.langRes1.Namespace = "";
            this.langRes1.Parent = this;
            // 
            // ercControls
            // 
            this.ercControls.BackColor = System.Drawing.Color.Transparent;
            this.ercControls.Dock = System.Windows.Forms.DockStyle.Top;
            this.ercControls.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
            this.ercControls.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.ercControls, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Properties)));
            this.ercControls.Margin = new System.Windows.Forms.Padding(0);
            this.ercControls.Name = "ercControls";
            this.ercControls.Padding = new System.Windows.Forms.Padding(0, 4, 0, 0);
            this.ercControls.Size = new System.Drawing.Size(526, 29);
            this.ercControls.TabIndex = 0;
            this.ercControls.TargetGrid = this.dlvList;
            // 
            // dlvList
            // 
            this.dlvList.AllowFiltering = true;
            this.dlvList.AutoClipboard = true;
            this.dlvList.AutoCompleteText = AlleVia.SMAP.Controls.ReportGrid.AutoCompleteEnum.COLUMN;
            this.dlvList.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.dlvList.ColumnInfo = "10,0,0,0,0,90,Columns:0{Width:142;}\t1{Width:142;}\t2{Width:142;}\t3{Width:142;}\t4" +
    "{Width:142;}\t5{Width:142;}\t6{Width:142;}\t7{Width:142;}\t8{Width:142;}\t";
            this.dlvList.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dlvList.ExtendLastCol = true;
            this.dlvList.ExtraExportableColumns = new string[0];
            this.dlvList.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None;
            this.dlvList.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
            this.dlvList.HandleSort = false;
            this.dlvList.HidePropClasses = new AlleVia.Common.Streams.PROP_CLASS[0];
            this.dlvList.IDColumnName = "id_doc";
            this.dlvList.Language = ((C1.Util.Localization.Language)(((C1.Util.Localization.Language)((C1.Util.Localization.Language.English | C1.Util.Localization.Language.Russian | C1.Util.Localization.Language.German)
            | C1.Util.Localization.Language.French))));
            this.dlvList.Location = new System.Drawing.Point(4, 0);
            this.langRes1.SetLRSable(this.dlvList, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Text)));
            this.dlvList.MarkNotEditableByColor = true;
            this.dlvList.MarkStatusByColor = true;
            this.dlvList.Name = "dlvList";
            this.dlvList.Rows.DefaultSize = 18;
            this.dlvList.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.CellRange;
            this.dlvList.Size = new System.Drawing.Size(518, 257);
            this.dlvList.TabIndex = 0;
            // 
            // ccButtons
            // 
            this.ccButtons.Controls.Add(this.chkAllowSMAPManagEdit);
            this.ccButtons.Controls.Add(this.btnUndo);
            this.ccButtons.Controls.Add(this.btnCancel);
            this.ccButtons.Controls.Add(this.btnCommit);
            this.ccButtons.DisabledBackColor = System.Drawing.Color.Empty;
            this.ccButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.ccButtons.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
            this.ccButtons.Location = new System.Drawing.Point(0, 286);
            this.langRes1.SetLRSable(this.ccButtons, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Text)));
            this.ccButtons.MinSize = new System.Drawing.Size(25, 25);
            this.ccButtons.Name = "ccButtons";
            this.ccButtons.Size = new System.Drawing.Size(526, 41);
            this.ccButtons.TabIndex = 2;
            this.ccButtons.Text = "ContainerControl1";
            // 
            // chkAllowSMAPManagEdit
            // 
            this.chkAllowSMAPManagEdit.Appearance = System.Windows.Forms.Appearance.Normal;
            this.chkAllowSMAPManagEdit.BackColor = System.Drawing.Color.Transparent;
            this.chkAllowSMAPManagEdit.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.chkAllowSMAPManagEdit.Checked = true;
            this.chkAllowSMAPManagEdit.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkAllowSMAPManagEdit.CheckValue = "Y";
            this.chkAllowSMAPManagEdit.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
            this.chkAllowSMAPManagEdit.ImageIndex = -1;
            this.chkAllowSMAPManagEdit.ImageList = null;
            this.chkAllowSMAPManagEdit.Location = new System.Drawing.Point(13, 14);
            this.langRes1.SetLRSable(this.chkAllowSMAPManagEdit, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Properties)));
            this.chkAllowSMAPManagEdit.Name = "chkAllowSMAPManagEdit";
            this.chkAllowSMAPManagEdit.Size = new System.Drawing.Size(255, 16);
            this.chkAllowSMAPManagEdit.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.chkAllowSMAPManagEdit.TabIndex = 3;
            this.chkAllowSMAPManagEdit.Text = "#Allow editing of SMAP management properties";
            this.chkAllowSMAPManagEdit.ToolTipText = "";
            this.chkAllowSMAPManagEdit.Visible = false;
            // 
            // btnUndo
            // 
            this.btnUndo.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnUndo.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.btnUndo.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnUndo.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
            this.btnUndo.Location = new System.Drawing.Point(127, 10);
            this.langRes1.SetLRSable(this.btnUndo, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Properties)));
            this.btnUndo.Name = "btnUndo";
            this.btnUndo.Size = new System.Drawing.Size(128, 28);
            this.btnUndo.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnUndo.TabIndex = 0;
            this.btnUndo.Text = "#Undo";
            this.btnUndo.Tooltip = "tooltip";
            // 
            // btnCancel
            // 
            this.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnCancel.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
            this.btnCancel.Location = new System.Drawing.Point(395, 10);
            this.langRes1.SetLRSable(this.btnCancel, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Properties)));
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(128, 28);
            this.btnCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "#Cancel";
            // 
            // btnCommit
            // 
            this.btnCommit.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnCommit.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.btnCommit.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnCommit.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnCommit.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
            this.btnCommit.Location = new System.Drawing.Point(261, 10);
            this.langRes1.SetLRSable(this.btnCommit, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Properties)));
            this.btnCommit.Name = "btnCommit";
            this.btnCommit.Size = new System.Drawing.Size(128, 28);
            this.btnCommit.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnCommit.TabIndex = 1;
            this.btnCommit.Text = "#Apply";
            // 
            // ccList
            // 
            this.ccList.Controls.Add(this.dlvList);
            this.ccList.DisabledBackColor = System.Drawing.Color.Empty;
            this.ccList.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ccList.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
            this.ccList.Location = new System.Drawing.Point(0, 29);
            this.langRes1.SetLRSable(this.ccList, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Text)));
            this.ccList.MinSize = new System.Drawing.Size(25, 25);
            this.ccList.Name = "ccList";
            this.ccList.Padding = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.ccList.Size = new System.Drawing.Size(526, 257);
            this.ccList.TabIndex = 1;
            this.ccList.Text = "ContainerControl1";
            // 
            // HelpProvider1
            // 
            this.langRes1.SetLRSable(this.HelpProvider1, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Properties)));
            // 
            // pnlMain
            // 
            this.pnlMain.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.pnlMain.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.pnlMain.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.pnlMain.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.pnlMain.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.pnlMain.Style.GradientAngle = 90;
            this.pnlMain.CanvasColor = System.Drawing.SystemColors.Control;
            this.pnlMain.Controls.Add(this.ccList);
            this.pnlMain.Controls.Add(this.ccButtons);
            this.pnlMain.Controls.Add(this.ercControls);
            this.pnlMain.DisabledBackColor = System.Drawing.Color.Empty;
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
            this.pnlMain.Location = new System.Drawing.Point(5, 31);
            this.langRes1.SetLRSable(this.pnlMain, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Text)));
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(526, 327);
            this.pnlMain.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.pnlMain.TabIndex = 8;
            this.pnlMain.Text = "AbsolutePanelC1";
            // 
            // RibbonMainC1
            // 
            this.RibbonMainC1.AutoExpand = false;
            this.RibbonMainC1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.RibbonMainC1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.RibbonMainC1.CanCustomize = false;
            this.RibbonMainC1.CaptionVisible = true;
            this.RibbonMainC1.Dock = System.Windows.Forms.DockStyle.Top;
            this.RibbonMainC1.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
            this.RibbonMainC1.ForeColor = System.Drawing.Color.Black;
            this.RibbonMainC1.KeyTipsFont = new System.Drawing.Font("Tahoma", 7F);
            this.RibbonMainC1.Location = new System.Drawing.Point(5, 1);
            this.langRes1.SetLRSable(this.RibbonMainC1, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Text)));
            this.RibbonMainC1.Name = "RibbonMainC1";
            this.RibbonMainC1.QuickToolbarItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnHelp});
            this.RibbonMainC1.Size = new System.Drawing.Size(526, 30);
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
            this.RibbonMainC1.TabGroupHeight = 14;
            this.RibbonMainC1.TabIndex = 30;
            this.RibbonMainC1.Text = "@ribbonMainC1";
            // 
            // btnHelp
            // 
            this.btnHelp.AutoExpandOnClick = true;
            this.btnHelp.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnHelp.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.btnHelp.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            this.langRes1.SetLRSable(this.btnHelp, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Properties)));
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.F1);
            this.btnHelp.Tooltip = "Open the help file";
            this.btnHelp.ToolTipText = "Open the help file";
            // 
            // DocumentPropertyEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.ClientSize = new System.Drawing.Size(536, 363);
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.RibbonMainC1);
            this.HelpProvider1.SetHelpKeyword(this, "Editing_File_Properties.htm");
            this.HelpProvider1.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            this.langRes1.SetLRSable(this, ((AlleVia.Common.LRSOption)(AlleVia.Common.LRSOption.Properties)));
            this.MinimumSize = new System.Drawing.Size(536, 230);
            this.Name = "DocumentPropertyEditor";
            this.HelpProvider1.SetShowHelp(this, true);
            this.Text = "#Document Property Editor";
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dlvList)).EndInit();
            this.ccButtons.ResumeLayout(false);
            this.ccButtons.PerformLayout();
            this.ccList.ResumeLayout(false);
            this.pnlMain.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }

}
