/*
 * Shows a document's variant properties in an editable grid bound to the VarChar table of an
 * in-memory data set, and closes with OK. Setting Document clears the data set and collects every
 * SMAPVAR property with its name and unit from the category property cache. It then sorts them by
 * SortString and adds them as rows. While editing, the grid asks for each row's property metadata
 * through NeedPropInfo, which maps the grid row back to a table row. The GotFocus handler detaches
 * itself after starting an edit, and OnClosing attaches it again.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Windows.Forms;

namespace AlleVia.SMAP.PartFinderLib
{

    [System.Runtime.InteropServices.ComVisible(false)]
    public partial class EditVariant : Common.UserInterfaces.Controls.FormC
    {
        /// <summary>
        /// Grid and button handlers are wired in every mode; the help, header and sorting setup
        /// below runs only outside design mode.
        /// </summary>
        public EditVariant() : base()
        {
            // This call is required by the Windows Form Designer.
            InitializeComponent();

            // Add any initialization after the InitializeComponent() call
            epgVariant.NeedPropInfo += epgVariant_NeedPropInfo;
            epgVariant.LeaveOnBottom += epgVariant_LeaveOnBottom;
            epgVariant.LeaveOnTop += epgVariant_LeaveOnTop;

            epgVariant.GotFocus += epgVariant_GotFocus;
            btnOK.Click += btnOK_Click;

            // Add any constructor code after InitializeComponent call
            if (!DesignMode)
            {
                // Initialize control
                Common.UserInterfaces.Controls.HelpSettings HS = Base.Settings.CreateHelpSettings("PartFinder", helpProvider1.GetHelpKeyword(this));
                // Initialize gets a localizer, the roaming settings manager and help settings
                // built from this form's help keyword.
                Initialize(Base.LocalLRS.CreateILRSx(), Base.BaseSettings.SettingsManagerRoaming, HS);

                // Help
                btnHelp.Image = Base.Resources._16_Help.ToBitmap();

                // Set texts
                btnHelp.Tooltip = Common.Singleton<Common.LRS>.Instance["AlleVia.SMAP.Controls", "btnHelp.Tooltip", "#Help tooltip"];

                // Connect Help.
                btnHelp.Click += (sender, e) => Help.ShowHelp(this, HelpNamespace, HelpKeyword);

                // Row 0 is the header row, so columns 1 to 3 get the localized captions, each with
                // a default text.
                epgVariant.EditOptions = C1.Win.C1FlexGrid.EditFlags.All;
                epgVariant[0, 1] = Base.LocalLRS.GetStr("strCharacteristic", "#Characteristic");
                epgVariant[0, 2] = Base.LocalLRS.GetStr("strValue", "#Value");
                epgVariant[0, 3] = Base.LocalLRS.GetStr("strUnit", "#Unit");
                epgVariant.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
            }
        }

        //Control overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if ((components != null))
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Typed data set whose VarChar table is the grid's DataSource and is exposed through
        /// VarCharTable.
        /// </summary>
        protected EditVariantSet evsVariant;
        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        internal Controls.Visibility.ContainerControl ccButtons;
        internal Common.UserInterfaces.Controls.ButtonC btnOK;
        private Common.UserInterfaces.Controls.AbsolutePanelC pnlMain;
        internal Common.UserInterfaces.Controls.RibbonMainC RibbonMainC1;
        private Common.UserInterfaces.Controls.ToolStripMenuItemC btnHelp;
        internal Controls.EditPropertyGrid epgVariant;
        protected Common.LangRes langRes1;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EditVariant));
            components = new System.ComponentModel.Container();
            langRes1 = new Common.LangRes(components);
            ccButtons = new Controls.Visibility.ContainerControl();
            btnOK = new Common.UserInterfaces.Controls.ButtonC();
            pnlMain = new Common.UserInterfaces.Controls.AbsolutePanelC();
            epgVariant = new Controls.EditPropertyGrid();
            evsVariant = new EditVariantSet();
            RibbonMainC1 = new Common.UserInterfaces.Controls.RibbonMainC();
            btnHelp = new Common.UserInterfaces.Controls.ToolStripMenuItemC();
            ((System.ComponentModel.ISupportInitialize)langRes1).BeginInit();
            ccButtons.SuspendLayout();
            pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)epgVariant).BeginInit();
            ((System.ComponentModel.ISupportInitialize)evsVariant).BeginInit();
            SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.SetLRSable(this.vlValidator, AlleVia.Common.LRSOption.LRSable);
            this.langRes1.ControlClass = "EditVariant";
            this.langRes1.Namespace = "";
            this.langRes1.Parent = this;
            // 
            // ccButtons
            // 
            this.ccButtons.Controls.Add(this.btnOK);
            this.ccButtons.DisabledBackColor = System.Drawing.Color.Empty;
            this.ccButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.ccButtons.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)238));
            this.ccButtons.Location = new System.Drawing.Point(0, 73);
            this.langRes1.SetLRSable(this.ccButtons, AlleVia.Common.LRSOption.Cosmetic);
            this.ccButtons.MinSize = new System.Drawing.Size(25, 25);
            this.ccButtons.Name = "ccButtons";
            this.ccButtons.Size = new System.Drawing.Size(240, 48);
            this.ccButtons.TabIndex = 1;
            // 
            // btnOK
            // 
            this.btnOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnOK.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnOK.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)238));
            this.btnOK.Location = new System.Drawing.Point(99, 10);
            this.langRes1.SetLRSable(this.btnOK, AlleVia.Common.LRSOption.LRSable);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(128, 28);
            this.btnOK.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "#OK";
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.ccButtons);
            this.pnlMain.Controls.Add(this.epgVariant);
            this.pnlMain.DisabledBackColor = System.Drawing.Color.Empty;
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)238));
            this.pnlMain.Location = new System.Drawing.Point(5, 29);
            this.langRes1.SetLRSable(this.pnlMain, AlleVia.Common.LRSOption.LRSable);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(240, 121);
            this.pnlMain.TabIndex = 0;
            // 
            // epgVariant
            // 
            this.epgVariant.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.epgVariant.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
            this.epgVariant.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                            | System.Windows.Forms.AnchorStyles.Left)
                            | System.Windows.Forms.AnchorStyles.Right)));
            this.epgVariant.AutoSizeAfterEdit = false;
            this.epgVariant.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.epgVariant.ColumnInfo = resources.GetString("epgVariant.ColumnInfo");
            this.epgVariant.ComboColumns = new string[] {"strVal"};
            this.epgVariant.DataSource = evsVariant.VarChar;
            this.epgVariant.ExtendLastCol = true;
            this.epgVariant.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)238));
            this.epgVariant.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown;
            this.epgVariant.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.epgVariant, AlleVia.Common.LRSOption.Cosmetic);
            this.epgVariant.Name = "epgVariant";
            this.epgVariant.Rows.Count = 1;
            this.epgVariant.Rows.DefaultSize = 20;
            this.epgVariant.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell;
            this.epgVariant.Size = new System.Drawing.Size(240, 73);
            this.epgVariant.StyleInfo = resources.GetString("epgVariant.StyleInfo");
            this.epgVariant.TabIndex = 0;
            this.epgVariant.ValueColumn = "strVal";
            this.epgVariant.ShowSort = true;
            this.epgVariant.ShowSortPosition = C1.Win.C1FlexGrid.ShowSortPositionEnum.Top;
            // 
            // evsVariant
            // 
            this.evsVariant.DataSetName = "EditVariantSet";
            this.evsVariant.Locale = new System.Globalization.CultureInfo("en-US");
            this.langRes1.SetLRSable(this.evsVariant, AlleVia.Common.LRSOption.LRSable);
            this.evsVariant.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema;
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
            this.RibbonMainC1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)238));
            this.RibbonMainC1.ForeColor = System.Drawing.Color.Black;
            this.RibbonMainC1.KeyTipsFont = new System.Drawing.Font("Tahoma", 7F);
            this.RibbonMainC1.Location = new System.Drawing.Point(5, 1);
            this.langRes1.SetLRSable(this.RibbonMainC1, AlleVia.Common.LRSOption.Translable);
            this.RibbonMainC1.Name = "RibbonMainC1";
            this.RibbonMainC1.QuickToolbarItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnHelp});
            this.RibbonMainC1.Size = new System.Drawing.Size(240, 28);
            this.RibbonMainC1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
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
            this.btnHelp.AutoExpandOnClick = true;
            this.btnHelp.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.btnHelp.ImageFixedSize = new System.Drawing.Size(16, 16);
            this.btnHelp.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
            this.langRes1.SetLRSable(this.btnHelp, AlleVia.Common.LRSOption.LRSable);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.F1);
            this.btnHelp.Tooltip = "Open the help file";
            this.btnHelp.ToolTipText = "Open the help file";
            // 
            // EditVariant
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(250, 155);
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.RibbonMainC1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.FormType = Common.UserInterfaces.Controls.FormC.eFormType.ToolFormResizable;
            this.HelpKeyword = "PartFinder_Overview.htm";
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.LRSable);
            this.MaximizeBox = false;
            this.MaximumSize = new System.Drawing.Size(1000, 800);
            this.MinimumSize = new System.Drawing.Size(250, 155);
            this.Name = "EditVariant";
            this.ShowIcon = false;
            this.Text = "#EditVariant";
            ((System.ComponentModel.ISupportInitialize)langRes1).EndInit();
            ccButtons.ResumeLayout(false);
            pnlMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)epgVariant).EndInit();
            ((System.ComponentModel.ISupportInitialize)evsVariant).EndInit();
            ResumeLayout(false);

        }

        protected Document.DBDocument doc;
        /// <summary>
        /// Set true once OnLoad has sized and focused the grid.
        /// </summary>
        protected bool isLoaded;
        public EditVariantSet.VarCharDataTable VarCharTable
        {
            get
            {
                return evsVariant.VarChar;
            }
        }
        /// <summary>
        /// Must hold a value before Document is set: "name" sorts by property name and anything
        /// else by value, while "ASC" gives ascending order and anything else descending.
        /// </summary>
        public string SortString { get; set; }

        public Document.DBDocument Document
        {
            get
            {
                return doc;
            }
            set
            {
                doc = value;
                evsVariant.Clear();

                var L = new List<(int ID, string Prop, string Val, string Unit)>();
                foreach (Base.PropValTwin V in doc.Properties)
                    if (V.SmapTyp == Common.Streams.PROP_CLASS.SMAPVAR)
                    {
                        // The cache entry for the pair of category and property is cast to
                        // SMAPPropDef, so it must be one.
                        var PD = (Document.SMAPPropDef)SMAP.Document.DBCache.CatProp[doc.ID_Cat, V.Id_prop];
                        string Unit = PD.GetStrUnit();
                        L.Add((V.Id_prop, PD.Name, V.strVal, Unit));
                    }

                // If SortString is null, Contains throws, the empty catch swallows it and the list
                // keeps its collected order.
                try
                {
                    // Example: "name DESC" gives sortCol 2 and asc false, so p2.Prop is compared
                    // with p1.Prop and names run from Z to A.
                    int sortCol = SortString.Contains("name") ? 2 : 3;
                    bool asc = SortString.Contains("ASC");
                    L.Sort((p1, p2) => sortCol != 2
                    ? (asc ? p1.Val.CompareTo(p2.Val) : p2.Val.CompareTo(p1.Val))
                    : (asc ? p1.Prop.CompareTo(p2.Prop) : p2.Prop.CompareTo(p1.Prop)));
                }
                catch
                {
                }

                // Enable sorting because empty table now
                epgVariant.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.SingleColumn;

                // Rows are added after sorting, so the table order follows SortString.
                foreach (var P in L)
                    evsVariant.VarChar.AddVarCharRow(P.ID, P.Prop, P.Val, P.Unit);
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Sets the OK result and hides the form.
            DialogResult = DialogResult.OK;
            Hide();
        }

        private void epgVariant_NeedPropInfo(object sender, Controls.EditPropertyGrid.PropInfoEventArgs e)
        {
            // DataIndex maps the grid row to its VarChar row even after the grid is re-sorted,
            // which yields the property ID to look up.
            Document.SMAPPropDef PropDef = (Document.SMAPPropDef)SMAP.Document.DBCache.CatProp[doc.ID_Cat, evsVariant.VarChar[epgVariant.Rows[e.Row].DataIndex].ID];
            e.PropertyKey.Name = PropDef.Name;
            e.PropertyKey.SMAPType = PropDef.SmapType;
            e.PropertyKey.UnitClass = PropDef.UnitClass;
            e.PropertyKey.Unit = PropDef.Unit;
        }

        /// <summary>
        /// Tabbing past the last row is cancelled and focus moves to OK.
        /// </summary>
        private void epgVariant_LeaveOnBottom(object sender, System.ComponentModel.CancelEventArgs e)
        {
            btnOK.Select();
            e.Cancel = true;
        }

        /// <summary>
        /// Moving above the first row is cancelled the same way, with focus going to OK.
        /// </summary>
        private void epgVariant_LeaveOnTop(object sender, System.ComponentModel.CancelEventArgs e)
        {
            btnOK.Select();
            e.Cancel = true;
        }

        private void epgVariant_GotFocus(object sender, EventArgs e)
        {
            // Disconnect GotFocus event listener to prevent keyboard bug
            epgVariant.GotFocus -= epgVariant_GotFocus;

            // Rows.Fixed counts header rows, so with no variants (Count 1, Fixed 1) OK is disabled
            // and no edit starts.
            btnOK.Enabled = epgVariant.Rows.Count > epgVariant.Rows.Fixed;
            if (!btnOK.Enabled)
                return;
            // A current row inside the header is moved to the first data row before editing the
            // value column.
            if (epgVariant.Row < epgVariant.Rows.Fixed)
                epgVariant.Row = epgVariant.Rows.Fixed;
            epgVariant.StartEditing(epgVariant.Row, epgVariant.Cols[epgVariant.ValueColumn].Index);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // Takes the owner's icon when there is an owner.
            if (Owner != null)
                Icon = Owner.Icon;

            // Force grid size.
            Base.FormSet.GetSet(epgVariant, Base.Branding.AppName);
            // Shrinks the form by the grid's unused height: a 73 px grid with three rows of 20 px
            // gives 73 - 60 - 2 = 11 px less, and more rows make the form grow.
            Height = Height - (epgVariant.Height - epgVariant.Rows.DefaultSize * epgVariant.Rows.Count - 2);

            epgVariant.Select();
            isLoaded = true;
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            // Grid settings and edit history are saved before the base closing logic runs.
            Base.FormSet.SaveSet(epgVariant, Base.Branding.AppName);
            epgVariant.SaveHistory();

            epgVariant.Select();   // Prevent control from looking in other controls after closing
            base.OnClosing(e);

            // Connect GotFocus event listener to prevent keyboard bug
            epgVariant.GotFocus += epgVariant_GotFocus;
        }

        public override void Localize(Common.ILRS Lrs)
        {
            // Translations are applied again by rerunning langRes1's EndInit with CallInEndInit
            // set.
            langRes1.CallInEndInit = true; langRes1.EndInit();
        }
    }
}
