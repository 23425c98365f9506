/*
 * A WinForms user control that acts as a paging bar for a Pager and as an expand/collapse switch
 * for a linked panel. When the Pager raises DataChange, the control resets the page spinner's
 * range, the button states and the "/ N" label; PageChanged moves the spinner to the current page.
 * The spinner and the first/last buttons write back to the Pager, and Refresh raises
 * RefreshRequested. The toggle button hides or shows the linked panel, and the panel's own
 * visibility changes flow back to the toggle and the caption. Between BeginInit and EndInit, a
 * panel assignment is held in pendingEMPanel and applied in EndInit.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Linq;
using AlleVia.Common;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Controls;



namespace AlleVia.SMAP.PartFinderLib
{
	[ComVisible(false)]
	public class PagerButtons : AlleVia.SMAP.Controls.Visibility.UserControl, ISupportInitialize
    {
        private System.ComponentModel.IContainer components;
        internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC paButtons;
        internal System.Windows.Forms.ImageList imButtons;
        internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnRefresh;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblPageCount;
        internal AlleVia.Common.UserInterfaces.Controls.IntegerInputC nudPage;
        internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnFirst;
        internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnLast;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblExpandText;
        internal AlleVia.SMAP.Base.Controls.ToolTip.Button chkExpandCollapse;
        internal System.Windows.Forms.ToolTip ttButtons;

        private Pager _pg;
        private I_VisibilityManageable _mExpandManagedPanel;
        private System.Windows.Forms.Form _myForm;

        //Constructors
        public PagerButtons()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

            // Event Wiring

            
            btnRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            nudPage.ValueChanged += new System.EventHandler(nudPage_ValueChanged);
            nudPage.LostFocus += new System.EventHandler(nudPage_LostFocus);
            btnFirst.Click += new System.EventHandler(btnFirst_Click);
            btnLast.Click += new System.EventHandler(btnLast_Click);
            chkExpandCollapse.CheckedChanged += new System.EventHandler(chkExpandCollapse_CheckedChanged);
            // Localized tooltips are set here and replace the designer's placeholder texts; an
            // empty string is the fallback when no resource is found.
            btnFirst.Tooltip = Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.PartFinderLib", "paButtonsBtnFirstToolTip", ""];
            btnLast.Tooltip = Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.PartFinderLib", "paButtonsBtnLastToolTip", ""];
            btnRefresh.Tooltip = Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.PartFinderLib", "btnRefreshToolTip", ""];

        }

        /// <summary>
        /// Releases the designer container, which owns the image list and the tooltip component.
        /// </summary>
        protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PagerButtons));
            this.paButtons = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
            this.chkExpandCollapse = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.nudPage = new AlleVia.Common.UserInterfaces.Controls.IntegerInputC();
            this.btnFirst = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.btnLast = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.btnRefresh = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
            this.lblPageCount = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblExpandText = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.imButtons = new System.Windows.Forms.ImageList(this.components);
            this.ttButtons = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.paButtons.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudPage)).BeginInit();
            this.SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.CallInEndInit = true;
            this.langRes1.ControlClass = "PagerButtons";
            // 
            // paButtons
            // 
            this.paButtons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.paButtons.Controls.Add(this.chkExpandCollapse);
            this.paButtons.Controls.Add(this.nudPage);
            this.paButtons.Controls.Add(this.btnFirst);
            this.paButtons.Controls.Add(this.btnLast);
            this.paButtons.Controls.Add(this.btnRefresh);
            this.paButtons.Controls.Add(this.lblPageCount);
            this.paButtons.Controls.Add(this.lblExpandText);
            this.paButtons.DisabledBackColor = System.Drawing.Color.Empty;
            this.paButtons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.paButtons.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.paButtons.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable(this.paButtons, AlleVia.Common.LRSOption.On);
            this.paButtons.Name = "paButtons";
            this.paButtons.Size = new System.Drawing.Size(351, 29);
            this.paButtons.TabIndex = 0;
            // 
            // chkExpandCollapse
            // 
            this.chkExpandCollapse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.chkExpandCollapse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.chkExpandCollapse.AutoCheckOnClick = true;
            this.chkExpandCollapse.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.chkExpandCollapse.Enabled = false;
            this.chkExpandCollapse.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.chkExpandCollapse.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.chkExpandCollapse.Location = new System.Drawing.Point(266, 3);
            this.langRes1.SetLRSable(this.chkExpandCollapse, AlleVia.Common.LRSOption.Off);
            this.chkExpandCollapse.Name = "chkExpandCollapse";
            this.chkExpandCollapse.Size = new System.Drawing.Size(78, 20);
            this.chkExpandCollapse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.chkExpandCollapse.TabIndex = 16;
            this.chkExpandCollapse.Text = "#C/E";
            this.chkExpandCollapse.ToolTipText = "";
            // 
            // nudPage
            // 
            // 
            // 
            // 
            this.nudPage.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.nudPage.Enabled = false;
            this.nudPage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.nudPage.Location = new System.Drawing.Point(51, 3);
            this.langRes1.SetLRSable(this.nudPage, AlleVia.Common.LRSOption.On);
            this.nudPage.Name = "nudPage";
            this.nudPage.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.nudPage.ShowUpDown = true;
            this.nudPage.Size = new System.Drawing.Size(40, 21);
            this.nudPage.TabIndex = 10;
            // 
            // btnFirst
            // 
            this.btnFirst.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnFirst.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnFirst.Enabled = false;
            this.btnFirst.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnFirst.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnFirst.Image = ((System.Drawing.Image)(resources.GetObject("btnFirst.Image")));
            this.btnFirst.Location = new System.Drawing.Point(3, 3);
            this.langRes1.SetLRSable(this.btnFirst, AlleVia.Common.LRSOption.On);
            this.btnFirst.Name = "btnFirst";
            this.btnFirst.Size = new System.Drawing.Size(20, 20);
            this.btnFirst.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnFirst.TabIndex = 8;
            this.btnFirst.Tooltip = "#Show first page of result";
            this.btnFirst.ToolTipText = "#Show first page of result";
            // 
            // btnLast
            // 
            this.btnLast.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnLast.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnLast.Enabled = false;
            this.btnLast.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnLast.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnLast.Image = ((System.Drawing.Image)(resources.GetObject("btnLast.Image")));
            this.btnLast.Location = new System.Drawing.Point(27, 3);
            this.langRes1.SetLRSable(this.btnLast, AlleVia.Common.LRSOption.On);
            this.btnLast.Name = "btnLast";
            this.btnLast.Size = new System.Drawing.Size(20, 20);
            this.btnLast.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnLast.TabIndex = 9;
            this.btnLast.Tooltip = "#Show last page of result";
            this.btnLast.ToolTipText = "#Show last page of result";
            // 
            // btnRefresh
            // 
            this.btnRefresh.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnRefresh.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnRefresh.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnRefresh.Enabled = false;
            this.btnRefresh.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnRefresh.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnRefresh.Location = new System.Drawing.Point(182, 3);
            this.langRes1.SetLRSable(this.btnRefresh, AlleVia.Common.LRSOption.On);
            this.btnRefresh.Name = "btnRefresh";
            this.btnRefresh.Size = new System.Drawing.Size(78, 20);
            this.btnRefresh.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnRefresh.TabIndex = 13;
            this.btnRefresh.Text = "#Refresh";
            this.btnRefresh.ToolTipText = "";
            // 
            // lblPageCount
            // 
            this.lblPageCount.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblPageCount.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblPageCount.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblPageCount.Location = new System.Drawing.Point(93, 5);
            this.langRes1.SetLRSable(this.lblPageCount, AlleVia.Common.LRSOption.Off);
            this.lblPageCount.Name = "lblPageCount";
            this.lblPageCount.Size = new System.Drawing.Size(16, 16);
            this.lblPageCount.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblPageCount.TabIndex = 11;
            this.lblPageCount.Text = "/ 0";
            // 
            // lblExpandText
            // 
            this.lblExpandText.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblExpandText.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.lblExpandText.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblExpandText.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblExpandText.Location = new System.Drawing.Point(122, 7);
            this.langRes1.SetLRSable(this.lblExpandText, AlleVia.Common.LRSOption.On);
            this.lblExpandText.Name = "lblExpandText";
            this.lblExpandText.Size = new System.Drawing.Size(0, 0);
            this.lblExpandText.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblExpandText.TabIndex = 14;
            this.lblExpandText.TextAlignment = System.Drawing.StringAlignment.Center;
            // 
            // imButtons
            // 
            this.imButtons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imButtons.ImageStream")));
            this.langRes1.SetLRSable(this.imButtons, AlleVia.Common.LRSOption.On);
            this.imButtons.TransparentColor = System.Drawing.Color.Transparent;
            this.imButtons.Images.SetKeyName(0, "");
            this.imButtons.Images.SetKeyName(1, "");
            // 
            // ttButtons
            // 
            this.langRes1.SetLRSable(this.ttButtons, AlleVia.Common.LRSOption.On);
            // 
            // PagerButtons
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.Controls.Add(this.paButtons);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.On);
            this.Name = "PagerButtons";
            this.Size = new System.Drawing.Size(351, 29);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.paButtons.ResumeLayout(false);
            this.paButtons.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudPage)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

        //events
        public event System.EventHandler RefreshRequested;

        //properties
        protected Pager pg
        {
            get
            {
                return this._pg;
            }
            set
            {
                // The old pager is detached before the new one is stored, so a replaced pager no
                // longer drives these controls; assigning the same pager again detaches and
                // reattaches it, so handlers are not doubled.
                if (_pg != null) _pg.DataChange -= new System.EventHandler(pg_DataChange);
                if (_pg != null) _pg.PageChanged -= new AlleVia.SMAP.Base.PageChangedEventHandler(pg_PageChanged);
                _pg = value;
                if (_pg != null) _pg.DataChange += new System.EventHandler(pg_DataChange);
                if (_pg != null) _pg.PageChanged += new AlleVia.SMAP.Base.PageChangedEventHandler(pg_PageChanged);
            }
        }
        /// <summary>
        /// A null default keeps the designer from serialising an unset data source.
        /// </summary>
        [DefaultValue(typeof(Pager), null)]
        public Pager DataSource
        {
            get
            {
                return this.pg;
            }

            set
            {
                this.pg = value;
            }
        }

        /// <summary>
        /// The setter moves the VisibleChanged subscription from the old panel to the new one, so
        /// only the current panel updates the toggle.
        /// </summary>
        protected I_VisibilityManageable mExpandManagedPanel
        {
            get
            {
                return this._mExpandManagedPanel;
            }
            set
            {
                if (_mExpandManagedPanel != null) _mExpandManagedPanel.VisibleChanged -= new System.EventHandler(recSet_VisibleChanged);
                _mExpandManagedPanel = value;
                if (_mExpandManagedPanel != null) _mExpandManagedPanel.VisibleChanged += new System.EventHandler(recSet_VisibleChanged);
            }
        }

        [DefaultValue(typeof(ContainerControl), null)]
        public I_VisibilityManageable ExpandManagedPanel
        {
            get
            {
                return this.mExpandManagedPanel;
            }

            set
            {
                SetExpandManagedPanel(value);
            }
        }

        protected System.Windows.Forms.Form myForm
        {
            get
            {
                // FindForm is called once, on first use, and the result is cached; if the control
                // is later moved to another form, the first form is still used.
                if (_myForm == null)
                {
                    _myForm = this.FindForm();
                }
                return _myForm;
            }
        }

        //methods

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
        }

        /// <summary>
        /// The control's Text is the caption shown in lblExpandText while the panel is collapsed,
        /// so a new Text must refresh that label.
        /// </summary>
        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            SetExpandText();
        }

        protected virtual void SetExpandManagedPanel(I_VisibilityManageable value)
        {
            // Assigning the panel that is already set does nothing; inside BeginInit/EndInit the
            // value is only remembered and applied later by EndInit.
            if (value == this.mExpandManagedPanel) return;
            this.pendingEMPanel = value;
            if (isInit) return;
            bool enable = this.pendingEMPanel != null;
            chkExpandCollapse.Enabled = enable;
            // A checked toggle means the panel is hidden, so the check state is the inverse of the
            // panel's visibility.
            if(enable) chkExpandCollapse.Checked = !pendingEMPanel.Visible;
            this.mExpandManagedPanel = pendingEMPanel;
        }

        protected virtual void SetExpandText()
        {
            // During initialisation this is skipped; EndInit calls it once the panel is known.
            if (isInit) return;
            if (mExpandManagedPanel != null && !mExpandManagedPanel.Visible)
            {
                lblExpandText.Text = this.Text;
            }
            else
            {
                lblExpandText.Text = "";
            }
        }

        private void pg_DataChange(object sender, System.EventArgs e)
        {
            // With no pages the range is 0..0; otherwise it is 1..PageCount. Example: PageCount 0
            // gives min 0, max 0 and the label "/ 0"; PageCount 5 gives min 1, max 5.
            this.nudPage.MinValue = Convert.ToInt32(pg.PageCount == 0 ? 0 : 1);
            this.nudPage.MaxValue = pg.PageCount;
            // Navigation is enabled only when there are at least two pages, because a single page
            // leaves nothing to move to.
            this.nudPage.Enabled = pg.PageCount > 1;
            btnFirst.Enabled = pg.PageCount > 1;
            btnLast.Enabled = pg.PageCount > 1;
            this.lblPageCount.Text = "/ " + pg.PageCount.ToString();
            // Refresh stays disabled until the first DataChange arrives.
            btnRefresh.Enabled = true;
            // The page-count label's tooltip shows the pager's Count.
            this.ttButtons.SetToolTip(lblPageCount, Convert.ToString(pg.Count));
        }

        private void pg_PageChanged()
        {
            this.nudPage.Value = pg.Page;
        }

        private void nudPage_ValueChanged(System.Object sender, System.EventArgs e)
        {
            // A wait cursor covers the whole form while the pager switches pages; afterwards the
            // cursor is set to Default rather than restored to its previous value.
            myForm.Cursor = Cursors.WaitCursor;
            this.pg.Page = Convert.ToInt32(nudPage.Value);
            myForm.Cursor = Cursors.Default;
        }

        private void nudPage_LostFocus(Object sender, System.EventArgs e)
        {
            // When focus leaves, the spinner's current value is written back into itself, so the
            // control's Value setter runs once more with that value.
            this.nudPage.Value = this.nudPage.Value;
        }

        private void btnFirst_Click(System.Object sender, System.EventArgs e)
        {
            myForm.Cursor = Cursors.WaitCursor;
            this.pg.FirstPage();
            myForm.Cursor = Cursors.Default;
        }

        private void btnLast_Click(System.Object sender, System.EventArgs e)
        {
            myForm.Cursor = Cursors.WaitCursor;
            this.pg.LastPage();
            myForm.Cursor = Cursors.Default;
        }

        /// <summary>
        /// The flag is true between BeginInit and EndInit; pendingEMPanel holds the last panel
        /// assigned during that time.
        /// </summary>
        private bool isInit = false;
        protected I_VisibilityManageable pendingEMPanel;

        public virtual void BeginInit()
        {
            isInit = true;
        }

        public virtual void EndInit()
        {
            // The flag must be cleared first; otherwise SetExpandManagedPanel would only store the
            // value again and return.
            isInit = false;
            SetExpandManagedPanel(pendingEMPanel);
            SetExpandText();
        }

        private void chkExpandCollapse_CheckedChanged(object sender, EventArgs e)
        {
            if (mExpandManagedPanel != null)
            {
                // Unchecked shows the panel and checked hides it.
                mExpandManagedPanel.Visible = !chkExpandCollapse.Checked;
            }
            if (chkExpandCollapse.Checked)
            {
                // Each lookup passes a module, a key and a fallback text that is used when no
                // resource exists.
                chkExpandCollapse.Text = Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.PartFinderLib", "chkExpandCollapseCollapse", "#Collapse"];
                chkExpandCollapse.Tooltip = Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.PartFinderLib", "chkExpandCollapseCollapseTooltip", "#Collapse"];
            }
            else
            {
                chkExpandCollapse.Text = Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.PartFinderLib", "chkExpandCollapseExpand", "#Expand"];
                chkExpandCollapse.Tooltip = Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.PartFinderLib", "chkExpandCollapseExpandTooltip", "#Expand"];
            }
        }

        private void recSet_VisibleChanged(object sender, EventArgs e)
        {
            // When the panel's visibility is changed elsewhere, the toggle is synced to it.
            // Example: the panel is hidden, so Checked becomes true, the toggle's handler sets
            // Visible to false again (no change) and the text switches to Collapse.
            chkExpandCollapse.Checked = !mExpandManagedPanel.Visible;
            SetExpandText();
        }
        
        private void btnRefresh_Click(object sender, EventArgs e)
        {
            // The event is raised only when it has subscribers, and the click's event args are
            // passed on.
            if (RefreshRequested != null) RefreshRequested(this, e);
        }
        
    }
}
