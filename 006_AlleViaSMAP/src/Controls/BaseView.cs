/*
 * Shows project documents in a tree-styled C1FlexGrid, one document per row. There are three fixed
 * columns (type, status, document name), and each displayable property from the active
 * PropertyStorage list adds one more column. Setting Document or Project resets the grid, writes
 * the header row, calls the FillProjectBody overload that the subclass implements, then applies
 * layout in SetFlexGrid and raises DocumentSourceChanged. Context menu items come from a
 * DocumentsViewMenu and are wired through property setters, and their clicks raise bookmark or
 * quick-view requests or export the grid. I_DocumentsView is served by reading the DBDocument
 * stored in the current row's UserData, with ProjectDocuments indexing documents by ID and path
 * and ProjectList exposing the data rows as a zero-based list.
 */
using System;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.Common.Streams;
using C1.Win.C1FlexGrid;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;


namespace AlleVia.SMAP.Controls
{
    /// <summary>
    /// Abstract base: subclasses must implement both FillProjectBody overloads, and they may
    /// override FillProjectRow, SetFlexGrid, SetDefaults, OnRowIDChanged and OnValidateBookmark.
    /// </summary>
    public abstract class BaseView : BaseGrid, I_DocumentsView
    {
        /// <summary>
        /// The enum values are used directly as column indexes (Type = 0, Status = 1, Document =
        /// 2), so they must stay in step with ConstColumnsCount.
        /// </summary>
        public enum FixViewColumn
        {
            Type,
            Status,
            Document
        } ;
        /// <summary>
        /// Count of the leading fixed columns; property columns added by FillProjectHeader start at
        /// index 3.
        /// </summary>
        protected const int ConstColumnsCount = 3;
        /// <summary>
        /// Created in InitializeComponent and used as the fallback whenever PropertyStorage is set
        /// to null, so pSRProps is never left null by that setter.
        /// </summary>
        protected PropertyStorage psProps;
        private IContainer components = null;
        protected ctrIconStorage pIcons = new ctrIconStorage();
        /// <summary>
        /// Created in InitializeComponent; the constructor copies its items into the mi*
        /// properties, so it must exist before those assignments run.
        /// </summary>
        public DocumentsViewMenu dvmMenu;


        private readonly int LastWidth;
        private int FixWidth;
        protected AlleVia.SMAP.Base.FileServer.BrowseDialog sfdExport;
        //flag to indicate paint state
        private bool bIsPainted;
        protected Project pProject;
        protected bool m_KeepSelectionOnCM;
        protected PropertyIDList pPropList;
        /// <summary>
        /// Active property storage; its list from GetPropList(-2) decides which extra columns the
        /// header gets.
        /// </summary>
        protected PropertyStorage pSRProps = new PropertyStorage();
        protected DBDocument pDocument = null;
        protected bool bHighlightOutOfDateDocs;
        protected bool bShowCheckboxes = false;
        /// <summary>
        /// When false, the Document and Project setters reload pSRProps from a null string
        /// collection before reading the property list.
        /// </summary>
        protected bool bOnline = false;
        /// <summary>
        /// Styles below are created once in AddStyles and handed out by GetPowerStyle,
        /// GetOutOfDateStyle and DisableDocument.
        /// </summary>
        protected CellStyle stlNormalStyle;
        protected CellStyle stlDraftStyle;
        protected CellStyle stlOutOfDateStyle;
        protected CellStyle stlDisableStyle;
        protected CellStyle stlBoldStyle;
        protected CellStyle stlOutOfDateDraftStyle;
        protected CellStyle stlDividedStyle;
        protected CellStyle stlDividedDraftStyle;
        protected CellStyle stlDividedBoldStyle;
        protected CellStyle stlBoldDraftStyle;
        protected CellStyle stlDividedBoldDraftStyle;
        protected CellStyle stlConnectionStyle;
        protected CellStyle stlBoldConnectionStyle;
        protected CellStyle stlDividedConnectionStyle;
        protected CellStyle stlDividedBoldConnectionStyle;
        protected CellStyle stlOutOfDateConnectionStyle;



        /// <summary>
        /// ID/path index returned as DocumentSource; cleared each time Document or Project is set.
        /// </summary>
        protected ProjectDocuments documents = new ProjectDocuments();
        /// <summary>
        /// Built in the constructor because it needs a reference to this view.
        /// </summary>
        protected ProjectList docList;


        /// <summary>
        /// Creates an new control and sets its defaults
        /// </summary>
        public BaseView()
        {
            // Handlers are attached before InitializeComponent, so they are already in place when
            // the designer settings are applied.
            Paint += new PaintEventHandler(BaseView_Paint);
            this.SizeChanged += new EventHandler(ProjectView_SizeChanged);

            // This call is required by the Windows Form Designer.
            InitializeComponent();
            // Created after InitializeComponent so the grid is already configured when the list
            // wraps it.
            docList = new ProjectList(this);

            //Some default settings
            AddStyles();
            SetStyles();
            // SetDefaults is virtual and called from the base constructor, so an override runs
            // before the derived class's own constructor body.
            SetDefaults();

            // Each assignment goes through a property setter that attaches the matching Click
            // handler, so the menu items react only after these lines.
            miAddBookmark = dvmMenu.miAddBookmark;
            miRemoveBookmark = dvmMenu.miRemoveBookmark;
            miVeiwSetting = dvmMenu.miVeiwSetting;
            miQuickView = dvmMenu.miQuickView;
            this.miExport = dvmMenu.miExport;
            this.miExportHTML = dvmMenu.miExportHTML;
            this.miExportText = dvmMenu.miExportText;
            this.miExpandAll = dvmMenu.miExpandAll;
            this.miCollapseAll = dvmMenu.miCollapseAll;
            this.miSep0 = dvmMenu.miSep0;
            this.miSep1 = dvmMenu.miSep1;

            // Links stays disabled in this view, while the separator and Expand/Collapse All items
            // are made visible.
            dvmMenu.miLinks.Enabled = false;
            dvmMenu.miSep1.Visible = true;
            dvmMenu.miExpandAll.Visible = true;
            dvmMenu.miCollapseAll.Visible = true;

            this.sfdExport =
                new Base.FileServer.BrowseDialog();
        }
        /// <summary>
        /// Setting PropertyStorage to null swaps pSRProps back to the internal psProps, dropping
        /// the reference to any storage supplied from outside.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            this.PropertyStorage = null;
            if (disposing)
                if (components != null)
                    components.Dispose();

            base.Dispose(disposing);
        }

        #region "Component Designer generated code"
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.psProps = new PropertyStorage();
            this.dvmMenu = new DocumentsViewMenu();
            ((System.ComponentModel.ISupportInitialize)(this.psProps)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.psProps.DataSetName = "PropertyStorageSet";
            this.psProps.Locale = new System.Globalization.CultureInfo("");
            this.psProps.UseSetting = AlleVia.SMAP.Document.PropertyStorage.UseSettingEnum.None;
            this.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.ColumnInfo = "0,0,0,0,0,90,Columns:";
            this.ExtendLastCol = true;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            ((C1.Win.C1FlexGrid.RowColCollection)(this.Rows)).Count = 1;
            base.Tree.Column = 2;
            ((System.ComponentModel.ISupportInitialize)(this.psProps)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();

        }
        #endregion

        #region "Events"

        public event System.EventHandler QuickViewRequest;
        public event System.EventHandler AddBookmarkRequest;
        public event System.EventHandler RemoveBookmarkRequest;
        /// <summary>
        /// Raised by OnValidateBookmark; a handler that sets Cancel disables both bookmark menu
        /// items.
        /// </summary>
        public event System.ComponentModel.CancelEventHandler ValidateBookmark;
        /// <summary>
        /// Each menu property setter below detaches the Click handler from the old item before
        /// attaching it to the new one, so reassigning an item never leaves a second handler on it.
        /// </summary>
        private System.Windows.Forms.MenuItem withEventsField_miAddBookmark;
        internal System.Windows.Forms.MenuItem miAddBookmark
        {
            get { return withEventsField_miAddBookmark; }
            set
            {
                if (withEventsField_miAddBookmark != null)
                    withEventsField_miAddBookmark.Click -= miAddBookmark_Click;
                withEventsField_miAddBookmark = value;
                if (withEventsField_miAddBookmark != null)
                    withEventsField_miAddBookmark.Click += miAddBookmark_Click;
            }
        }
        private System.Windows.Forms.MenuItem withEventsField_miRemoveBookmark;
        internal System.Windows.Forms.MenuItem miRemoveBookmark
        {
            get { return withEventsField_miRemoveBookmark; }
            set
            {
                if (withEventsField_miRemoveBookmark != null)
                    withEventsField_miRemoveBookmark.Click -= miRemoveBookmark_Click;
                withEventsField_miRemoveBookmark = value;
                if (withEventsField_miRemoveBookmark != null)
                    withEventsField_miRemoveBookmark.Click += miRemoveBookmark_Click;
            }
        }
        private System.Windows.Forms.MenuItem withEventsField_miVeiwSetting;
        internal System.Windows.Forms.MenuItem miVeiwSetting
        {
            get { return withEventsField_miVeiwSetting; }
            set
            {
                if (withEventsField_miVeiwSetting != null)
                    withEventsField_miVeiwSetting.Click -= miVeiwSetting_Click;
                withEventsField_miVeiwSetting = value;
                if (withEventsField_miVeiwSetting != null)
                    withEventsField_miVeiwSetting.Click += miVeiwSetting_Click;
            }
        }
        private System.Windows.Forms.MenuItem withEventsField_miQuickView;
        internal System.Windows.Forms.MenuItem miQuickView
        {
            get { return withEventsField_miQuickView; }
            set
            {
                if (withEventsField_miQuickView != null)
                    withEventsField_miQuickView.Click -= miQuickView_Click;
                withEventsField_miQuickView = value;
                if (withEventsField_miQuickView != null)
                    withEventsField_miQuickView.Click += miQuickView_Click;
            }
        }
        /// <summary>
        /// No Click handler is wired to this item here; only its HTML and Text children are.
        /// </summary>
        internal System.Windows.Forms.MenuItem miExport;
        private System.Windows.Forms.MenuItem withEventsField_miExportHTML;
        internal System.Windows.Forms.MenuItem miExportHTML
        {
            get { return withEventsField_miExportHTML; }
            set
            {
                if (withEventsField_miExportHTML != null)
                    withEventsField_miExportHTML.Click -= miExportHTML_Click;
                withEventsField_miExportHTML = value;
                if (withEventsField_miExportHTML != null)
                    withEventsField_miExportHTML.Click += miExportHTML_Click;
            }
        }
        private System.Windows.Forms.MenuItem withEventsField_miExportText;
        internal System.Windows.Forms.MenuItem miExportText
        {
            get { return withEventsField_miExportText; }
            set
            {
                if (withEventsField_miExportText != null)
                    withEventsField_miExportText.Click -= miExportText_Click;
                withEventsField_miExportText = value;
                if (withEventsField_miExportText != null)
                    withEventsField_miExportText.Click += miExportText_Click;
            }
        }
        private System.Windows.Forms.MenuItem withEventsField_miExpandAll;
        internal System.Windows.Forms.MenuItem miExpandAll
        {
            get { return withEventsField_miExpandAll; }
            set
            {
                if (withEventsField_miExpandAll != null)
                    withEventsField_miExpandAll.Click -= miExpandAll_Click;
                withEventsField_miExpandAll = value;
                if (withEventsField_miExpandAll != null)
                    withEventsField_miExpandAll.Click += miExpandAll_Click;
            }
        }
        private System.Windows.Forms.MenuItem withEventsField_miCollapseAll;
        internal System.Windows.Forms.MenuItem miCollapseAll
        {
            get { return withEventsField_miCollapseAll; }
            set
            {
                if (withEventsField_miCollapseAll != null)
                    withEventsField_miCollapseAll.Click -= miCollapseAll_Click;
                withEventsField_miCollapseAll = value;
                if (withEventsField_miCollapseAll != null)
                    withEventsField_miCollapseAll.Click += miCollapseAll_Click;
            }
        }
        internal System.Windows.Forms.MenuItem miSep0;
        internal System.Windows.Forms.MenuItem miSep1;
        #endregion

        #region "Properties"


        /// <summary>
        /// Gets/Sets the database document
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false)]
        public DBDocument Document
        {
            get { return pDocument; }
            set
            {
                // A null value is ignored, so the previous document and grid content stay as they
                // were.
                if (value != null)
                {
                    pDocument = value;
                    if (!bOnline)
                        pSRProps.Load((System.Collections.Specialized.StringCollection)null);
                    pPropList = pSRProps.GetPropList(-2);
                    // Painting is suspended for the rebuild and switched back on after
                    // SetFlexGrid.
                    this.Redraw = false;
                    // Clears content and resets the grid to one header row and three columns
                    // before the header is refilled.
                    SetFlexGridAsTreeVeiw();
                    // Clearing the selection makes SelectedDocument return null while the rows are
                    // being rebuilt.
                    this.Row = -1;
                    documents.Clear();
                    FillProjectHeader();
                    // Calls the parameterless overload; the Project setter calls the overload that
                    // takes the project.
                    FillProjectBody();
                    SetFlexGrid();
                    this.Redraw = true;
                    if (DocumentSourceChanged != null)
                        DocumentSourceChanged(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Sets disablestyle for a Document
        /// </summary>
        /// <param name="pFlexRow"></param>
        public void DisableDocument(Row pFlexRow)
        {
            // The row's UserData must be a DBDocument, or the cast fails; the gray style is
            // applied and the document is flagged as disabled.
            pFlexRow.Style = stlDisableStyle;
            ((DBDocument)pFlexRow.UserData).PowerInfo.DocumentIsDisabled = true;
        }

        /// <summary>
        /// Sets up FlexGrid and fills out documents
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false)]
        public Project Project
        {
            get { return pProject; }
            set
            {
                // Same sequence as the Document setter, except the reset is done inline, which
                // leaves Tree.Column at the value set earlier (2 from InitializeComponent or
                // SetFlexGridAsTreeVeiw).
                if (value != null)
                {
                    pProject = value;
                    if (!bOnline)
                        pSRProps.Load((System.Collections.Specialized.StringCollection)null);
                    pPropList = pSRProps.GetPropList(-2);
                    this.Redraw = false;
                    Clear(ClearFlags.Content);
                    Rows.Count = 1;
                    Cols.Count = 3;
                    this.Row = -1;
                    documents.Clear();
                    FillProjectHeader();
                    FillProjectBody(value);
                    SetFlexGrid();
                    this.Redraw = true;
                    if (DocumentSourceChanged != null)
                        DocumentSourceChanged(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Retrieves the cell style for a document containing power information
        /// </summary>
        /// <param name="eDocType">Document type to use</param>
        /// <param name="bIsOrgLoaded">Flag to see if the origin is loaded</param>
        /// <param name="bIsDivided">Flag to see if the originl has been devided</param>
        /// <returns>The CellStyle to use</returns>
        public CellStyle GetPowerStyle(DBDocument.PowerInformation.DocumentTypes eDocType
            , bool bIsOrgLoaded, bool bIsDivided)
        {
            // Types other than the three handled below keep the normal style; for example,
            // RefDraft with bIsOrgLoaded true and bIsDivided false gives stlBoldDraftStyle.
            CellStyle stlRetStyle = null;
            stlRetStyle = stlNormalStyle;
            switch (eDocType)
            {
                case DBDocument.PowerInformation.DocumentTypes.Link:
                    // A loaded origin selects a bold variant, and a divided one selects a
                    // dark-blue variant; both flags together select the divided-bold style.
                    if (bIsOrgLoaded)
                        if (bIsDivided)
                            stlRetStyle = stlDividedBoldStyle;
                        else
                            stlRetStyle = stlBoldStyle;
                    else if (bIsDivided)
                        stlRetStyle = stlDividedStyle;
                    else
                        stlRetStyle = stlNormalStyle;
                    break;

                case DBDocument.PowerInformation.DocumentTypes.RefDraft:
                    if (bIsOrgLoaded)
                        if (bIsDivided)
                            stlRetStyle = stlDividedBoldDraftStyle;
                        else
                            stlRetStyle = stlBoldDraftStyle;
                    else if (bIsDivided)
                        stlRetStyle = stlDividedDraftStyle;
                    else
                        stlRetStyle = stlDraftStyle;
                    break;

                case DBDocument.PowerInformation.DocumentTypes.Connection:
                    if (bIsOrgLoaded)
                        if (bIsDivided)
                            stlRetStyle = stlDividedBoldConnectionStyle;
                        else
                            stlRetStyle = stlBoldConnectionStyle;
                    else if (bIsDivided)
                        stlRetStyle = stlDividedConnectionStyle;
                    else
                        stlRetStyle = stlConnectionStyle;
                    break;
            }

            this.Refresh();
            return stlRetStyle;
        }

        /// <summary>
        /// Retrieves the style for an out of date document based on document type
        /// </summary>
        /// <param name="eDocType">Document type to use</param>
        /// <returns>the style to ude</returns>
        public CellStyle GetOutOfDateStyle(DBDocument.PowerInformation.DocumentTypes eDocType)
        {
            // Any document type not listed below falls back to the plain red out-of-date style.
            CellStyle stlRetStyle = null;
            // first set default
            stlRetStyle = stlOutOfDateStyle;
            switch (eDocType)
            {
                case DBDocument.PowerInformation.DocumentTypes.Link:
                    stlRetStyle = stlOutOfDateStyle;
                    break;

                case DBDocument.PowerInformation.DocumentTypes.RefDraft:
                    stlRetStyle = stlOutOfDateDraftStyle;
                    break;

                case DBDocument.PowerInformation.DocumentTypes.Connection:
                    stlRetStyle = stlOutOfDateConnectionStyle;
                    break;
            }
            return stlRetStyle;
        }

        /// <summary>
        /// Gets/sets whether style for out of date documents whould be applied
        /// </summary>
        [DefaultValue(true)]
        public bool HighlightOutOfDateDocs
        {
            // Only stored here; SetDefaults sets it to true, which matches the DefaultValue
            // attribute.
            get { return bHighlightOutOfDateDocs; }
            set { bHighlightOutOfDateDocs = value; }
        }

        /// <summary>
        /// Gets/Sets whether the checkbox column would be displayed
        /// </summary>
        [DefaultValue(false)]
        public bool ShowCheckboxes
        {
            // Read by SetFlexGrid to make the Document column editable, so a change takes effect
            // at the next Document or Project load.
            get { return bShowCheckboxes; }
            set { bShowCheckboxes = value; }
        }

        /// <summary>
        /// Gets/Sets the PropertyStorage File
        /// </summary>
        public PropertyStorage PropertyStorage
        {
            get { return pSRProps; }
            set
            {
                // Null selects the designer-created psProps instead.
                if (value == null)
                    pSRProps = psProps;
                else
                    pSRProps = value;
            }
        }

        /// <summary>
        /// Gets/Sets whether the control are to access the data of the database(online=true)
        /// or a document-collection in memory
        /// </summary>
        [DefaultValue(false)]
        public bool IsOnline
        {
            get { return bOnline; }
            set { bOnline = value; }
        }

        /// <summary>
        /// Gets the current selected document
        /// </summary>
        public DBDocument SelectedDocument
        {
            get
            {
                // Rows below Rows.Fixed are header rows, so a Row of -1 or 0 (with one fixed row)
                // yields null.
                if (Row < Rows.Fixed)
                    return null;
                return (DBDocument)Rows[Row].UserData;
            }
        }

        /// <summary>
        /// Gets whether the selection has to keep on context menu request
        /// </summary>
        [DefaultValue(true)]
        public bool KeepSelectionOnCM
        {
            // Read in OnMouseDown to decide whether a right-click moves the selection.
            get { return m_KeepSelectionOnCM; }
            set { m_KeepSelectionOnCM = value; }
        }


        #endregion

        #region "Protected Methods"

        /// <summary>
        /// Sets the appearance of the FlexGrid
        /// </summary>
        protected virtual void SetFlexGrid()
        {
            int i;

            AllowSorting = AllowSortingEnum.None;
            AllowDragging = AllowDraggingEnum.None;
            FocusRect = FocusRectEnum.None;
            SelectionMode = SelectionModeEnum.Row;
            ExtendLastCol = true;
            // Columns are auto-sized first, then the Document column gets 8 extra pixels.
            base.AutoSizeCols();
            Cols[(int)FixViewColumn.Document].Width = Cols[(int)FixViewColumn.Document].Width + 8;
            //adjust first and second column
            Cols[(int)FixViewColumn.Type].ImageAlign = ImageAlignEnum.CenterCenter;
            Cols[(int)FixViewColumn.Status].ImageAlign = ImageAlignEnum.CenterCenter;
            Cols[(int)FixViewColumn.Type].AllowResizing = false;
            Cols[(int)FixViewColumn.Status].AllowResizing = false;
            Cols[(int)FixViewColumn.Document].AllowResizing = false;

            // Sum of the three fixed column widths, for example 20 + 20 + 120 = 160.
            FixWidth = Cols[(int)FixViewColumn.Type].Width + Cols[(int)FixViewColumn.Status].Width + Cols[(int)FixViewColumn.Document].Width;
            //set all columns AllowEditing to false because we've checkboxes in the fixed grid here
            for (i = 0; i <= Cols.Count - 1; i++)
                Cols[i].AllowEditing = false;

            //But we will allow edit for the document column
            Cols[(int)FixViewColumn.Document].AllowEditing = bShowCheckboxes;
        }

        /// <summary>
        /// Sets up the FlexGrid as a Tree-like structure
        /// </summary>
        protected void SetFlexGridAsTreeVeiw()
        {

            // Setup the control: Tree style
            // Additional columns are required for showing the job and metadata info.
            this.Clear(ClearFlags.Content);
            this.Rows.Count = 1;
            this.Cols.Count = BaseView.ConstColumnsCount;
            // The tree outline is drawn in the Document column (index 2).
            base.Tree.Column = (int)FixViewColumn.Document;
        }

        /// <summary>
        /// Sets all values to defaults
        /// </summary>
        protected virtual void SetDefaults()
        {
            //Sets the default property values
            bShowCheckboxes = false;
            bHighlightOutOfDateDocs = true;
        }


        /// <summary>
        /// Fills out the header section of the FlexGrid
        /// </summary>
        protected void FillProjectHeader()
        {
            // Writes row 0: localized captions for the fixed columns, then one caption per
            // qualifying property.
            int i;
            PROP_CLASS eClass;

            //headers for status column
            base[0, (int)FixViewColumn.Type] = LocalLRS.GetStr("strType");
            base[0, (int)FixViewColumn.Status] = LocalLRS.GetStr("strStatus");
            base[0, (int)FixViewColumn.Document] = LocalLRS.GetStr("strPartName");

            //headers
            for (i = 0; i <= pPropList.Count - 1; i++)
            {
                eClass = DBCache.Properties[pPropList[i]].SmapType;
                if (eClass == PROP_CLASS.SMAP_PROP_CLASS_ATTRIBUTE |
                    eClass == PROP_CLASS.SMAP_PROP_CLASS_PUBLIC_PROPERTY |
                    eClass == PROP_CLASS.SMAP_PROP_CLASS_VIRTUAL_PROPERTY |
                    eClass == PROP_CLASS.SMAP_PROP_CLASS_TEMP_PUBLIC)
                {
                    Cols.Count += 1;
                    base[0, Cols.Count - 1] = ((PropDef)DBCache.Properties[pPropList[i]]).AliasName;
                    // The header style is looked up by the enum name of the property class, so
                    // Styles must already hold a style of that name.
                    SetCellStyle(0, Cols.Count - 1, this.Styles[eClass.ToString()]);
                }
            }
        }

        /// <summary>
        /// Fills out a row of the FlexGrid
        /// </summary>
        /// <param name="pNode"> FlexGrid Row</param>
        /// <param name="pDocRow">SmapDocument Rowinformation</param>
        protected virtual void FillProjectRow(Node pNode, DBDocument pDocRow)
        {
        }

        /// <summary>
        /// Adjusts the selection on a context menu request
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            // The base handler runs first, so the grid has processed the click before the
            // selection is adjusted.
            base.OnMouseDown(e);

            if (e.Button == MouseButtons.Right)
            {
                // Right-clicks on the header row or outside the rows do nothing here.
                if (MouseRow <= 0) // MouseRow зарезервирован в С1Grid..
                    return;

                // When the selection is not kept, right-clicking an unselected row selects it so
                // the context menu applies to that row; a row that is already selected stays as it
                // is.
                if (!this.KeepSelectionOnCM)
                    if (!Rows[MouseRow].Selected)
                        Select(MouseRow, MouseCol);
            }

            // A double left-click raises QuickViewRequest only if the current row holds a
            // document, checked through SelectedDocID rather than MouseRow.
            if ((e.Button == MouseButtons.Left) && (e.Clicks == 2))
            {
                if (MouseRow < 0)
                    return;

                var doc_id = SelectedDocID;
                if (doc_id != -1)
                    miQuickView_Click(null, null);
            }


        }

        #endregion

        #region "Private Methods"

        /// <summary>
        /// Each style is registered under a string key in Styles, and every font is derived from
        /// the control Font with the given FontStyle flags.
        /// </summary>
        private void AddStyles()
        {
            AlleVia.SMAP.Base.Controls.Utils.AddGridStyles(this);

            stlNormalStyle = this.Styles.Add("NORMAL_STYLE");
            stlDraftStyle = this.Styles.Add("DRAFT");
            stlDraftStyle.Font = new Font(Font, FontStyle.Italic);
            stlOutOfDateStyle = this.Styles.Add("OUTOFDATE");
            stlOutOfDateStyle.ForeColor = Color.Red;
            stlDisableStyle = this.Styles.Add("UNUSER");
            stlDisableStyle.ForeColor = Color.Gray;
            stlBoldStyle = this.Styles.Add("BOLD");
            stlBoldStyle.Font = new Font(Font, FontStyle.Bold);
            stlOutOfDateDraftStyle = this.Styles.Add("OUTOFDATE_DRAFT");
            stlOutOfDateDraftStyle.ForeColor = Color.Red;
            stlOutOfDateDraftStyle.Font = new Font(Font, FontStyle.Italic);
            stlDividedStyle = this.Styles.Add("DIVIDED");
            stlDividedStyle.ForeColor = Color.DarkBlue;
            stlDividedDraftStyle = this.Styles.Add("DIVIDED_DRAFT");
            stlDividedDraftStyle.ForeColor = Color.DarkBlue;
            stlDividedDraftStyle.Font = new Font(Font, FontStyle.Italic);
            stlDividedBoldStyle = this.Styles.Add("DIVIDED_BOLD");
            stlDividedBoldStyle.Font = new Font(this.Font, FontStyle.Bold);
            stlDividedBoldStyle.ForeColor = Color.DarkBlue;
            stlBoldDraftStyle = this.Styles.Add("BOLD_DRAFT");
            stlBoldDraftStyle.Font = new Font(this.Font, FontStyle.Bold | FontStyle.Italic);
            stlDividedBoldDraftStyle = this.Styles.Add("DIVIDED_BOLD_DRAFT");
            stlDividedBoldDraftStyle.Font = new Font(this.Font, FontStyle.Bold | FontStyle.Italic);
            stlDividedBoldDraftStyle.ForeColor = Color.DarkBlue;
            stlConnectionStyle = this.Styles.Add("CONNECT");
            stlConnectionStyle.Font = new Font(Font, FontStyle.Italic | FontStyle.Underline);
            stlBoldConnectionStyle = this.Styles.Add("BOLD_CONNECT");
            stlBoldConnectionStyle.Font = new Font(this.Font, FontStyle.Bold | FontStyle.Italic | FontStyle.Underline);
            stlDividedConnectionStyle = this.Styles.Add("DEVIDED_CONNECT");
            stlDividedConnectionStyle.ForeColor = Color.DarkBlue;
            stlDividedConnectionStyle.Font = new Font(this.Font, FontStyle.Italic | FontStyle.Underline);
            stlDividedBoldConnectionStyle = this.Styles.Add("DEVIDED_BOLD_CONNECT");
            stlDividedBoldConnectionStyle.Font = new Font(this.Font, FontStyle.Bold | FontStyle.Italic | FontStyle.Underline);
            stlDividedBoldConnectionStyle.ForeColor = Color.DarkBlue;
            stlOutOfDateConnectionStyle = this.Styles.Add("OUTOFDATE_CONNECT");
            stlOutOfDateConnectionStyle.ForeColor = Color.Red;
            stlOutOfDateConnectionStyle.Font = new Font(this.Font, FontStyle.Italic | FontStyle.Underline);
        }

        /// <summary>
        /// Grid-wide look: lavender alternate rows, no cell borders, left-centered text.
        /// </summary>
        private void SetStyles()
        {
            //Sets the default globals
            this.Styles.Alternate.BackColor = Color.Lavender;
            this.Styles.EmptyArea.BackColor = Color.WhiteSmoke;
            this.Styles.EmptyArea.Border.Color = System.Drawing.SystemColors.Control;
            this.Styles.Normal.Border.Style = BorderStyleEnum.None;
            this.Styles.Normal.TextAlign = TextAlignEnum.LeftCenter;
        }

        private void ProjectView_SizeChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Records that the control has been painted at least once.
        /// </summary>
        private void BaseView_Paint(object sender, PaintEventArgs e)
        {
            bIsPainted = true;
        }

        #endregion

        #region "Subroutines"

        /// <summary>
        /// The filter pairs the Text menu caption with the given extension; for example, "html"
        /// gives "&lt;caption&gt;|*.html".
        /// </summary>
        protected void OnExport(ExportTableModel expTable, string ext)
        {
            sfdExport.DefaultExt = ext;
            sfdExport.Filter = miExportText.Text + "|*." + ext;
            sfdExport.AddExtension = true;

            // Export and opening happen only when the user confirms the save dialog with OK.
            if (sfdExport.ShowDialog(AlleVia.SMAP.Base.FileServer.BROWSE_STYLE.SAVE, this.FindForm()) == DialogResult.OK)
            {
                expTable.ExportBaseView(sfdExport.FileName, this);
                OpenExportedDocument(sfdExport.FileName);
            }
        }

        /// <summary>
        /// Any exception from launching the exported file is swallowed, so the export itself still
        /// stands when no program can open it.
        /// </summary>
        private void OpenExportedDocument(string filePath)
        {
            try
            {
                Base.FileUtils.StartProcess(filePath, "");
            }
            catch (Exception)
            {

            }
        }

        private void miExportHTML_Click(object sender, EventArgs e)
        {
            OnExport(new ExportTableHTML(), "html");
        }
        private void miExportText_Click(object sender, EventArgs e)
        {
            OnExport(new ExportTableTXT(), "txt");
        }

        /// <summary>
        /// After the request, bookmark validation runs again so both bookmark items reflect the new
        /// state.
        /// </summary>
        private void miAddBookmark_Click(object sender, EventArgs e)
        {
            if (AddBookmarkRequest != null)
                AddBookmarkRequest(this, new EventArgs());

            OnValidateBookmark(new CancelEventArgs(false));
        }

        private void miRemoveBookmark_Click(object sender, EventArgs e)
        {
            if (RemoveBookmarkRequest != null)
                RemoveBookmarkRequest(this, new EventArgs());

            OnValidateBookmark(new CancelEventArgs(false));
        }

        private void miQuickView_Click(object sender, EventArgs e)
        {
            if (QuickViewRequest != null)
                QuickViewRequest(this, new EventArgs());
        }

        /// <summary>
        /// Hands editing of the view settings over to the active property storage.
        /// </summary>
        private void miVeiwSetting_Click(object sender, EventArgs e)
        {
            pSRProps.OnEditRequest();
        }

        private void miExpandAll_Click(object sender, EventArgs e)
        {
            ExpandAllNodes();
        }

        private void miCollapseAll_Click(object sender, EventArgs e)
        {
            CollapseAllNodes();
        }
        #endregion

        #region I_DocumentsView Members

        public event EventHandler SelectedDocumentChanged;
        public event EventHandler DocumentSourceChanged;


        /// <summary>
        /// Exposes the ID/path index rather than the grid rows.
        /// </summary>
        public I_DocEnumerable DocumentSource
        {
            get { return documents; }
        }

        public IReadList DocumentList
        {
            get { return docList; }
        }

        /// <summary>
        /// -1 means no document row is selected.
        /// </summary>
        public int SelectedDocID
        {
            get
            {
                DBDocument doc = SelectedDocument;
                if (doc == null)
                    return -1;
                return doc.ID;
            }
        }

        int I_DocumentsView.SelectedDocumentID
        {
            get { return SelectedDocID; }
        }

        /// <summary>
        /// Always holds one element, which is -1 when nothing is selected.
        /// </summary>
        public int[] SelectedDocIDs
        {
            get { return new int[] { SelectedDocID }; }
        }

        int[] I_DocumentsView.SelectedDocumentIDs
        {
            get { return SelectedDocIDs; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
            Browsable(false)]
        public int SelectedListIndex
        {
            // Converts between grid rows and zero-based data indexes; with Rows.Fixed = 1, Row 4
            // gives 3, setting 3 gives Row 4, and any negative value sets Row to -1.
            get
            {
                if (Row < Rows.Fixed)
                    return -1;
                return Row - Rows.Fixed;
            }
            set
            {
                if (value < 0)
                    Row = -1;
                else
                    Row = value + Rows.Fixed;
            }
        }

        public DocumentsViewMenu DocumentMenu
        {
            get { return dvmMenu; }
        }

        /// <summary>
        /// SelectedDocumentChanged fires only when the document ID changes, so moving to another
        /// column in the same row does not raise it, and neither does moving between two rows
        /// without documents (both -1).
        /// </summary>
        protected override void OnRowColChange(EventArgs e)
        {
            base.OnRowColChange(e);

            int currID = SelectedDocID;
            if (oldID != currID)
                OnRowIDChanged(new EventArgs());
            oldID = currID;

            // Bookmark validation runs on every row or column change.
            OnValidateBookmark(new CancelEventArgs(false));
        }

        protected virtual void OnRowIDChanged(EventArgs e)
        {
            if (SelectedDocumentChanged != null)
                SelectedDocumentChanged(this, new EventArgs());
        }

        /// <summary>
        /// Cancel starts as false, so both items are enabled unless a handler cancels; the two
        /// items are always enabled or disabled together.
        /// </summary>
        protected virtual void OnValidateBookmark(CancelEventArgs e)
        {
            if (ValidateBookmark != null)
                ValidateBookmark(this, e);

            miAddBookmark.Enabled = !e.Cancel;
            miRemoveBookmark.Enabled = !e.Cancel;
        }

        /// <summary>
        /// ID seen at the previous row/column change, used to detect document changes.
        /// </summary>
        protected int oldID = -1;

        /// <summary>
        /// Subclasses fill the rows from pDocument; called by the Document setter.
        /// </summary>
        protected abstract void FillProjectBody();

        /// <summary>
        /// Subclasses fill the rows from the given project; called by the Project setter.
        /// </summary>
        protected abstract void FillProjectBody(Project pProject);

        #endregion

        #region protected class ProjectDocuments

        /// <summary>
        /// Keeps two hashtables in step, one keyed by ID and one by file path, with path lookups
        /// ignoring case.
        /// </summary>
        protected class ProjectDocuments : I_DocEnumerable
        {

            #region I_DocEnumerable
            protected Hashtable docIdHT = new Hashtable();
            protected Hashtable docPathHT = new System.Collections.Hashtable(StringComparer.InvariantCultureIgnoreCase);
            /// <summary>
            /// Either indexer returns null when the key is absent.
            /// </summary>
            public I_Document this[int id] { get { return docIdHT[id] as I_Document; } }
            public I_Document this[string Filepath] { get { return docPathHT[Filepath] as I_Document; } }

            /// <summary>
            /// Enumerates the ID table, so the items are DictionaryEntry pairs of ID and document.
            /// </summary>
            public System.Collections.IEnumerator GetEnumerator()
            {
                return docIdHT.GetEnumerator();
            }

            #endregion

            public void Add(I_Document doc)
            {
                // Hashtable.Add throws on a duplicate key; if only the path is a duplicate, the ID
                // entry has already been stored when the exception is thrown.
                docIdHT.Add(doc.ID, doc);
                docPathHT.Add(doc.FilePath, doc);
            }

            public void Remove(int id)
            {
                // Looks up the stored document so both tables lose their entries even though only
                // the ID is given.
                Remove(this[id]);
            }

            public void Remove(string Filepath)
            {
                Remove(this[Filepath]);
            }

            public void Remove(I_Document doc)
            {
                docIdHT.Remove(doc.ID);
                docPathHT.Remove(doc.FilePath);
            }

            public void Clear()
            {
                docIdHT.Clear();
                docPathHT.Clear();
            }

            public bool Contains(int id)
            {
                return docIdHT.Contains(id);
            }
            public bool Contains(string Filepath)
            {
                return docPathHT.Contains(Filepath);
            }
            public bool Contains(I_Document doc)
            {
                // True if either the ID or the path is already present.
                return Contains(doc.ID) || Contains(doc.FilePath);
            }

        }
        #endregion

        #region protected class ProjectList

        /// <summary>
        /// FlexList adapter whose index 0 is the first data row below the fixed header rows.
        /// </summary>
        protected class ProjectList : FlexList
		{
			
			private BaseView view;

			public ProjectList(BaseView view) : base(view)
			{
				this.view = view;
			}
			
			public override bool Contains(object value)
			{
				// The value is cast to I_Document and checked against the view's ID/path index,
				// not against the grid rows.
				return view.documents.Contains((I_Document) value);
			}
			
			public override object this[int index]
			{
				// For example, with one fixed row, index 0 reads Rows[1].UserData.
				get { return view.Rows[view.Rows.Fixed + index].UserData; }
			}
		}


        #endregion
    }
}
