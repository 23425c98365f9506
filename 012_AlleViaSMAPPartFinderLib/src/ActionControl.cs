/*
 * Runs the action bar under a part finder: a read-only path box showing where the current document
 * lives, a close button, and a small layout engine that resizes and shifts buttons and checkboxes
 * between horizontal and vertical modes. The control follows a PFCore. Setting it subscribes to
 * document-change and action-request events, copies the core's current document into actDoc and
 * refreshes the path and buttons. Hiding and closing go through OnHide and the form's Closing
 * handler, where mHideActionPerformed makes BeforeHide run once per close. Layout changes run only
 * once a PFCore is set and OnLoad has fired; they walk linked chains of LayoutElement objects that
 * share static offset state.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.Common;
using DevComponents.DotNetBar;

namespace AlleVia.SMAP.PartFinderLib
{
    [ComVisible(false)]
    public class ActionControl : ControlC
    {
        public delegate void MenuItemEventHandler(object sender, MenuItemEventArgs e);

        public class MenuItemEventArgs : EventArgs
        {
            protected MenuItem[] mMenuItems;

            public MenuItemEventArgs()
            {
            }

            public MenuItemEventArgs(MenuItem[] menuItems) : this()
            {
                this.mMenuItems = menuItems;
            }

            public MenuItem[] MenuItems
            {
                get
                {
                    return this.mMenuItems;
                }
                set
                {
                    this.mMenuItems = value;
                }
            }
        }

        /// <summary>
        /// Wraps one control for layout switching and links to the next element in a chain. Its
        /// static state is shared by every element in the process. htCtrLE maps each wrapped
        /// control to its element. addSize carries the size change a subclass computes, for the
        /// base SetLayout to apply. drift adds up horizontal shift along a chain until InitLayout
        /// resets it.
        /// </summary>
        public class LayoutElement
        {
            public LayoutElement nextElement;

            public string text;

            /// <summary>
            /// Last applied direction: 1 for horizontal, -1 for vertical, 0 before any layout. When
            /// the new direction equals it, SetLayout skips the resize.
            /// </summary>
            protected int direction;

            /// <summary>
            /// Size captured at construction, the reference point subclasses compute their size
            /// changes from.
            /// </summary>
            protected Size originSize;

            protected Control ctr;

            private readonly AlleVia.SMAP.Base.Controls.ToolTip.IToolTip tt;

            private readonly bool doDrift;

            protected static Hashtable htCtrLE = new Hashtable();

            protected static bool doXPStyle = true;

            protected static Size addSize = new Size(0, 0);

            private static Size drift = new Size(0, 0);

            public LayoutElement(Control ctr, AlleVia.SMAP.Base.Controls.ToolTip.IToolTip tt, bool doDrift = true)
            {
                this.ctr = ctr;
                this.tt = tt;
                this.originSize = ctr.Size;
                this.text = ctr.Text;
                this.doDrift = doDrift;
                // Registers this element so GetControlLayout can find it; a later element for the
                // same control replaces the entry.
                LayoutElement.htCtrLE[ctr] = this;
            }

            public LayoutElement(Control ctr, AlleVia.SMAP.Base.Controls.ToolTip.IToolTip tt, LayoutElement nextElement, bool doDrift = true) : this(ctr, tt, doDrift)
            {
                this.nextElement = nextElement;
            }

            public static void InitLayout()
            {
                LayoutElement.InitLayout(0);
            }

            /// <summary>
            /// Starts a pass over a new chain with drift width back at zero, so shifts from the
            /// previous chain don't carry over.
            /// </summary>
            public static void InitLayout(int driftHeight)
            {
                LayoutElement.drift.Width = 0;
                LayoutElement.drift.Height = driftHeight;
            }

            /// <summary>
            /// Text is swapped on every call, even when the resize is skipped. Horizontal mode puts
            /// the label on the control and clears the tooltip; vertical mode clears the control
            /// text and shows the label as the tooltip.
            /// </summary>
            public virtual void SetLayout(SMAP.PartFinderLib.PFCore.LayoutModeEnum mode)
            {
                SMAP.PartFinderLib.PFCore.LayoutModeEnum layoutModeEnum = mode;
                if (layoutModeEnum != SMAP.PartFinderLib.PFCore.LayoutModeEnum.HORIZONTAL)
                {
                    if (layoutModeEnum == SMAP.PartFinderLib.PFCore.LayoutModeEnum.VERTICAL)
                    {
                        this.ctr.Text = "";
                        this.tt.ToolTipText = this.text;
                    }
                }
                else
                {
                    this.ctr.Text = this.text;
                    this.tt.ToolTipText = "";
                }
                int layoutDirection = LayoutElement.GetLayoutDirection(mode);
                if (!this.SkipLayout(layoutDirection))
                {
                    // With doDrift, this element's width change joins the running drift, and the
                    // control moves left by the total. A button that shrinks by 88 therefore moves
                    // 88 to the right, and every later element moves by the sum so far. With
                    // doDrift false the control still moves by the drift already built up but adds
                    // nothing to it. addSize is zeroed afterwards so the next element starts
                    // fresh.
                    if (this.doDrift)
                    {
                        LayoutElement.drift.Width += LayoutElement.addSize.Width;
                    }
                    this.ctr.Location = new Point(this.ctr.Location.X - LayoutElement.drift.Width, this.ctr.Location.Y);
                    this.ctr.Size = new Size(this.ctr.Size.Width + LayoutElement.addSize.Width, this.ctr.Size.Height);
                    this.direction = layoutDirection;
                    LayoutElement.addSize.Width = 0;
                    LayoutElement.addSize.Height = 0;
                }
            }

            protected virtual bool SkipLayout(int direction)
            {
                return this.direction == direction;
            }

            /// <summary>
            /// Maps HORIZONTAL to 1 and every other mode to -1.
            /// </summary>
            public static int GetLayoutDirection(SMAP.PartFinderLib.PFCore.LayoutModeEnum mode)
            {
                return Convert.ToInt32((mode == SMAP.PartFinderLib.PFCore.LayoutModeEnum.HORIZONTAL) ? 1 : -1);
            }

            public static LayoutElement GetControlLayout(Control ctr)
            {
                // Yields null for a control that was never wrapped.
                return (LayoutElement)htCtrLE[ctr];
            }
        }

        /// <summary>
        /// Button that is 40 by 20 in vertical mode, with the width scaled by the screen ratio, and
        /// its designed size in horizontal mode.
        /// </summary>
        public class LayoutButton : LayoutElement
        {
            public static Size VerticalModeSize = new Size(40, 20);

            protected int imageIndex;

            private SMAP.Base.Controls.ToolTip.Button btn;

            public LayoutButton(SMAP.Base.Controls.ToolTip.Button btn, bool doDrift = true) : base(btn, btn, doDrift)
            {
                this.Init(btn);
            }

            public LayoutButton(SMAP.Base.Controls.ToolTip.Button btn, LayoutElement nextElement, bool doDrift = true) : base(btn, btn, nextElement, doDrift)
            {
                this.Init(btn);
            }

            private void Init(SMAP.Base.Controls.ToolTip.Button btn)
            {
                this.btn = btn;
                // Buttons are designed horizontal, so starting at 1 makes the first horizontal
                // layout skip the resize.
                this.direction = 1;
            }

            public override void SetLayout(SMAP.PartFinderLib.PFCore.LayoutModeEnum mode)
            {
                int layoutDirection = LayoutElement.GetLayoutDirection(mode);
                if (!this.SkipLayout(layoutDirection))
                {
                    // The change is the signed gap between the designed width and the scaled
                    // vertical width. With a 128-wide button and ratio 1, going vertical gives
                    // -(128 - 40) = -88, so the width becomes 40 and the base shifts it 88 right;
                    // going back gives +88.
                    LayoutElement.addSize.Width = (int)(layoutDirection * ((double)this.originSize.Width - (double)LayoutButton.VerticalModeSize.Width * SMAP.Base.Utils.GetScreenRatioX2()));
                    LayoutElement.addSize.Height = layoutDirection * (this.originSize.Height - LayoutButton.VerticalModeSize.Height);
                    base.SetLayout(mode);
                }
            }
        }

        /// <summary>
        /// Checkbox that is 32 by 16 in vertical mode and, in horizontal mode, its designed width
        /// plus the measured label width.
        /// </summary>
        public class LayoutCheckbox : LayoutElement
        {
            public static Size VerticalModeSize = new Size(32, 16);

            protected int imageIndex;

            /// <summary>
            /// Pixel width of the label in the checkbox font, plus one and truncated, measured once
            /// at construction.
            /// </summary>
            protected int txWidth;

            private SMAP.Base.Controls.ToolTip.CheckBox chk;

            public LayoutCheckbox(SMAP.Base.Controls.ToolTip.CheckBox chk, bool doDrift = true) : base(chk, chk, doDrift)
            {
                this.Init(chk);
            }

            public LayoutCheckbox(SMAP.Base.Controls.ToolTip.CheckBox chk, LayoutElement nextElement, bool doDrift = true) : base(chk, chk, nextElement, doDrift)
            {
                this.Init(chk);
            }

            private void Init(SMAP.Base.Controls.ToolTip.CheckBox chk)
            {
                this.chk = chk;
                this.imageIndex = chk.ImageIndex;
                this.txWidth = (int)(chk.CreateGraphics().MeasureString(this.text, this.chk.Font).Width + 1f);
            }

            public override void SetLayout(SMAP.PartFinderLib.PFCore.LayoutModeEnum mode)
            {
                int layoutDirection = LayoutElement.GetLayoutDirection(mode);
                if (!this.SkipLayout(layoutDirection))
                {
                    // The sum of the old and new direction picks the case. -1 is a first layout
                    // going vertical, 1 is a first layout going horizontal, and 0 is a switch
                    // between modes; SkipLayout has already stopped 2 and -2. Example with
                    // designed width 20 and label width 50: first vertical gives 20 + 12 = 32,
                    // then horizontal adds 50 - 32 + 20 = 38 for 70, and going back subtracts 38
                    // for 32. A first horizontal layout gives 20 + 50 = 70.
                    int num = this.direction + layoutDirection;
                    if (num != -1)
                    {
                        if (num != 0)
                        {
                            if (num == 1)
                            {
                                LayoutElement.addSize.Width = this.txWidth;
                            }
                        }
                        else
                        {
                            LayoutElement.addSize.Width = layoutDirection * (this.txWidth - LayoutCheckbox.VerticalModeSize.Width + this.originSize.Width);
                            LayoutElement.addSize.Height = layoutDirection * (this.originSize.Height - LayoutCheckbox.VerticalModeSize.Height);
                        }
                    }
                    else
                    {
                        LayoutElement.addSize.Width = LayoutCheckbox.VerticalModeSize.Width - this.originSize.Width;
                        LayoutElement.addSize.Height = LayoutCheckbox.VerticalModeSize.Height - this.originSize.Height;
                    }
                    base.SetLayout(mode);
                }
            }
        }

        private IContainer components;

        protected internal SMAP.Base.Controls.ToolTip.Button btnHide;

        /// <summary>
        /// Current document, replaced from pfc.Document on every document change. An ID of zero or
        /// less means there is none, and the path box is cleared.
        /// </summary>
        protected AlleVia.SMAP.Document.DBDocument actDoc = new AlleVia.SMAP.Document.DBDocument();

        internal AlleVia.SMAP.Controls.ctrBrowsePath cbpPartPath;

        /// <summary>
        /// Set when hiding went through OnHide or a selection, so the Closing handler skips
        /// BeforeHide once and clears the flag.
        /// </summary>
        protected bool mHideActionPerformed;

        private PFForm _myForm;

        protected bool mUserTopMostSetting;

        private PFCore _pfc;

        protected Options pfOpt;

        private bool isLoaded;

        protected LayoutButton firstButton;

        protected LayoutCheckbox firstCheckbox;

        /// <summary>
        /// Direction of the previous SetLayoutMode. It starts at 1 to match the designed horizontal
        /// layout.
        /// </summary>
        private int lastLayoutDirection = 1;

        public ActionControl()
        {
            this.InitializeComponent();
            if (!base.DesignMode)
            {
                this.btnHide.Click += new EventHandler(this.btnHide_Click);
                base.Enabled = true;
                // The path box only displays the document path: browsing is off and the text is
                // read-only.
                this.cbpPartPath.btnBrowse.Enabled = false;
                this.cbpPartPath.sfdFile.ctrl = this.cbpPartPath;
                this.cbpPartPath.txtPath.ReadOnly = true;
                this.cbpPartPath.txtPath.BackColor = Color.Empty;
                // Must follow InitializeComponent, because LayoutButton captures btnHide's
                // designed size at construction.
                this.InitControlLayout();
                this.btnHide.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "ActionControlBtnHideTooltip", this.btnHide.Text];
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(ActionControl));
            this.cbpPartPath = new AlleVia.SMAP.Controls.ctrBrowsePath();
            this.btnHide = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.langRes1.BeginInit();
            base.SuspendLayout();
            this.langRes1.CallInEndInit = true;
            this.langRes1.ControlClass = "ActionControl";
            this.cbpPartPath.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
            this.cbpPartPath.BackColor = Color.Transparent;
            this.cbpPartPath.BrowseStyle = SMAP.Controls.ctrBrowsePath.browseStyle.bpFileOpen;
            this.cbpPartPath.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            this.cbpPartPath.Location = new Point(4, 4);
            this.langRes1.SetLRSable(this.cbpPartPath, LRSOption.ContentAlignment);
            this.cbpPartPath.Name = "cbpPartPath";
            this.cbpPartPath.RootDir = null;
            this.cbpPartPath.Size = new Size(728, 24);
            this.cbpPartPath.strStartPath = null;
            this.cbpPartPath.TabIndex = 0;
            this.btnHide.AccessibleRole = AccessibleRole.PushButton;
            this.btnHide.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.btnHide.ColorTable = eButtonColor.Magenta;
            this.btnHide.FlatStyle = FlatStyle.Flat;
            this.btnHide.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            this.btnHide.Image = (Image)componentResourceManager.GetObject("btnHide.Image");
            this.btnHide.Location = new Point(470, 32);
            this.langRes1.SetLRSable(this.btnHide, LRSOption.ContentAlignment);
            this.btnHide.Name = "btnHide";
            this.btnHide.Size = new Size(128, 28);
            this.btnHide.Style = eDotNetBarStyle.Office2007;
            this.btnHide.TabIndex = 1;
            this.btnHide.Text = "#Close";
            this.btnHide.ToolTipText = "";
            base.AutoScaleDimensions = new SizeF(96f, 96f);
            base.Controls.Add(this.cbpPartPath);
            base.Controls.Add(this.btnHide);
            this.langRes1.SetLRSable(this, LRSOption.ContentAlignment);
            base.Name = "ActionControl";
            base.Size = new Size(736, 63);
            this.langRes1.EndInit();
            base.ResumeLayout(false);
        }

        public void TrySelectCategory()
        {
            // Selects automatically only when exactly one category exists; otherwise the user
            // chooses.
            if (this.pfc.Categories.Count == 1)
            {
                this.pfc.SelectCategory(this.pfc.Categories.Value(0), PFCore.SelectIDEnum.EMPTY);
            }
        }

        public void SelectCategory(AlleVia.SMAP.Document.Category cat, PFCore.SelectIDEnum docAutoSelect = PFCore.SelectIDEnum.EMPTY)
        {
            this.pfc.SelectCategory(cat, docAutoSelect);
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public SMAP.Base.DocDNFTerm DocumentFilter
        {
            get
            {
                return this.pfc.DocumentFilter;
            }
            set
            {
                this.pfc.DocumentFilter = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public PFCore.StandardUserEnum StandardUserFilter
        {
            get
            {
                return this.pfc.StandardUserFilter;
            }
            set
            {
                this.pfc.StandardUserFilter = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public string[] DocGUIDFilter
        {
            get
            {
                return this.pfc.DocGUIDFilter;
            }
            set
            {
                this.pfc.DocGUIDFilter = value;
            }
        }

        public void SetHideActionPerformed()
        {
            this.mHideActionPerformed = true;
        }

        public bool HideActionPerformed
        {
            get
            {
                return this.mHideActionPerformed;
            }
        }

        public virtual void PerformDefaultAction()
        {
        }

        /// <summary>
        /// With no current document the path is cleared. Otherwise the path is reloaded and the
        /// caret is placed after its last character. The close button is enabled in both cases.
        /// </summary>
        public virtual void RefreshButtons()
        {
            if (this.actDoc.ID <= 0)
            {
                this.cbpPartPath.txtPath.Text = "";
                this.cbpPartPath.filePath = "";
            }
            else
            {
                this.refreshPartPath();
                this.cbpPartPath.txtPath.SelectionStart = this.cbpPartPath.txtPath.TextLength;
            }
            this.btnHide.Enabled = true;
        }

        protected virtual void refreshPartPath()
        {
            this.cbpPartPath.txtPath.Text = FileServer.GetDisplayPath(this.actDoc.DisplayPath());
            this.cbpPartPath.filePath = this.actDoc.DisplayPath();
        }

        protected internal virtual void BeforeHide()
        {
        }

        /// <summary>
        /// BeforeHide runs here, and the flag is set so the Closing handler doesn't run it again
        /// when btnHide_Click then closes the form.
        /// </summary>
        protected virtual void OnHide()
        {
            this.BeforeHide();
            this.mHideActionPerformed = true;
            this.Form.Hide();
        }

        private void btnHide_Click(object sender, EventArgs e)
        {
            this.OnHide();
            this.Form.Close();
        }

        protected PFForm myForm
        {
            get
            {
                return this._myForm;
            }
            // Moves the Closing subscription from the old form to the new one, so the control
            // reacts to one form at a time.
            set
            {
                var form = this._myForm;
                if (form != null)
                {
                    form.Closing -= this.myForm_Closing;
                }
                this._myForm = value;
                form = this._myForm;
                if (form != null)
                {
                    form.Closing += this.myForm_Closing;
                }
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual PFForm Form
        {
            get
            {
                return this.myForm;
            }
            set
            {
                this.myForm = value;
            }
        }

        [DefaultValue(false)]
        public bool UserTopMostSetting
        {
            get
            {
                return this.mUserTopMostSetting;
            }
            set
            {
                this.mUserTopMostSetting = value;
            }
        }

        protected PFCore pfc
        {
            get
            {
                return this._pfc;
            }
            // Moves the DocumentChanged and DocumentActionRequest subscriptions to the new core;
            // assigning null only detaches them.
            set
            {
                var pfcore = this._pfc;
                if (pfcore != null)
                {
                    pfcore.DocumentChanged -= this.pfc_DocumentChanged;
                    pfcore.DocumentActionRequest -= this.pfc_DocumentActionRequest;
                }
                this._pfc = value;
                pfcore = this._pfc;
                if (pfcore != null)
                {
                    pfcore.DocumentChanged += this.pfc_DocumentChanged;
                    pfcore.DocumentActionRequest += this.pfc_DocumentActionRequest;
                }
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PFCore PFCore
        {
            get
            {
                return this.pfc;
            }
            // A non-null core brings in its current document and options and applies its layout
            // mode. SetLayoutMode does nothing until OnLoad has run, and OnLoad calls it again at
            // that point.
            set
            {
                this.pfc = value;
                if (value != null)
                {
                    this.OnDocumentChanged();
                    this.pfOpt = this.pfc.PFCoreOptions;
                    this.SetLayoutMode();
                }
                else
                {
                    this.pfOpt = null;
                }
            }
        }

        public virtual bool OnCADRefresh()
        {
            return true;
        }

        public virtual void FreeAllLics()
        {
        }

        public void TrySelectDocument(AlleVia.SMAP.Document.DBDocument doc)
        {
            // A null document is ignored rather than passed to the core.
            if (doc != null)
            {
                this.pfc.SelectDocument(doc);
            }
        }

        public AlleVia.SMAP.Document.DBDocument TrySelectDocument()
        {
            return this.pfc.TrySelectDocument(PFCore.SelectIDEnum.ALONE, PFCore.SelectIDEnum.ALONE);
        }

        protected void OnDocumentChanged()
        {
            this.SetActDoc();
            this.RefreshButtons();
        }

        protected virtual void SetActDoc()
        {
            this.actDoc = this.pfc.Document;
        }

        protected virtual void BeforeClose()
        {
        }

        /// <summary>
        /// Closing the form without OnHide or a selection runs BeforeHide. Otherwise the flag is
        /// consumed and reset, so the next show starts clean. BeforeClose runs only if no handler
        /// has cancelled the close.
        /// </summary>
        private void myForm_Closing(object sender, CancelEventArgs e)
        {
            if (!this.mHideActionPerformed)
            {
                this.BeforeHide();
            }
            else
            {
                this.mHideActionPerformed = false;
            }
            if (!e.Cancel)
            {
                this.BeforeClose();
            }
        }

        private void pfc_DocumentChanged(object sender, EventArgs e)
        {
            this.OnDocumentChanged();
        }

        private void pfc_DocumentActionRequest(object sender, EventArgs e)
        {
            this.PerformDefaultAction();
        }

        private void pfOpt_ASMAsWFFolderChanged(object sender, EventArgs e)
        {
            this.refreshPartPath();
        }

        /// <summary>
        /// isLoaded limits this layout pass to the first load, and it is the gate SetLayoutMode
        /// checks.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (!this.isLoaded)
            {
                PFForm form = this.myForm;
                if (form != null)
                {
                    _ = form.IsLoaded;
                }
                this.isLoaded = true;
                this.SetLayoutMode();
            }
        }

        public virtual void SetLayoutMode()
        {
            if (this.pfc == null || !this.isLoaded)
            {
                return;
            }
            PFCore.LayoutModeEnum layoutMode = this.pfc.LayoutMode;
            int layoutDirection = LayoutElement.GetLayoutDirection(layoutMode);
            // Because directions are ±1, dropHeight is -1 when going from horizontal to vertical,
            // 1 when going back and 0 when nothing changed. The checkbox chain starts with a drift
            // height of 4 times it and the button chain with 8 times it, each with drift width
            // back at zero.
            int dropHeight = (layoutDirection - this.lastLayoutDirection) / 2;
            // Layout is suspended so the many moves and resizes don't each trigger their own
            // layout pass.
            this.SuspendLayout();
            LayoutElement.InitLayout(dropHeight * 4);
            ActionControl.SetLayoutMode(layoutMode, this.firstCheckbox);
            LayoutElement.InitLayout(dropHeight * 8);
            ActionControl.SetLayoutMode(layoutMode, this.firstButton);
            this.lastLayoutDirection = layoutDirection;
            this.ResumeLayout();
        }

        /// <summary>
        /// Walks the chain from firstElement through nextElement. A null first element, such as an
        /// unset firstCheckbox, makes this do nothing.
        /// </summary>
        protected static void SetLayoutMode(PFCore.LayoutModeEnum mode, LayoutElement firstElement)
        {
            for (LayoutElement nextElement = firstElement; nextElement != null; nextElement = nextElement.nextElement)
            {
                nextElement.SetLayout(mode);
            }
        }

        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
        }

        private void InitControlLayout()
        {
            // The base chain holds only btnHide; subclasses add their own buttons in front of it.
            this.firstButton = new LayoutButton(this.btnHide, true);
        }
    }
}
