/*
 * Extends the action bar with a Select button. It captures the part finder's current selection and
 * hides the form, leaving the results readable through SelectedDocument, SelectedDocuments,
 * SelectedDocumentIDs and SelectedViewer. The core's default-action request clicks Select, and the
 * button is enabled only while there is a current document. Closing with the close button or the
 * window runs BeforeHide, which clears the captured results.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using AlleVia.Common;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AlleVia.SMAP.Base.Controls.ToolTip;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;
using DevComponents.DotNetBar;
using AlleVia.Common.UserInterfaces.Controls;

namespace AlleVia.SMAP.PartFinderLib
{
    [ComVisible(false)]
    public class ActionSelect : ActionControl
    {
        private IContainer components;

        internal global::AlleVia.SMAP.Base.Controls.ToolTip.Button btnSelect;

        protected DBDocument doc;

        protected DBDocArray docs;

        protected int[] docIDs;

        protected I_DocumentListViewer docViewer;

        public ActionSelect() : base()
        {
            this.InitializeComponent();
            this.btnSelect.Click += new EventHandler(this.btnSelect_Click);
            this.InitControlLayout();
            this.btnHide.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "ActionSelectBtnHideTooltip", this.btnHide.Text];
            this.btnSelect.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "ActionSelectBtnSelectTooltip", this.btnSelect.Text];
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
            ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(ActionSelect));
            this.btnSelect = new SMAP.Base.Controls.ToolTip.Button();
            this.langRes1.BeginInit();
            base.SuspendLayout();
            this.btnHide.Image = (Image)componentResourceManager.GetObject("btnHide.Image");
            this.btnHide.Location = new Point(469, 32);
            this.langRes1.SetLRSable(this.btnHide, LRSOption.ContentAlignment);
            this.btnHide.TabIndex = 3;
            this.langRes1.ControlClass = "ActionSelect";
            this.btnSelect.AccessibleRole = AccessibleRole.PushButton;
            this.btnSelect.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.btnSelect.ColorTable = eButtonColor.Magenta;
            this.btnSelect.Enabled = false;
            this.btnSelect.FlatStyle = FlatStyle.Flat;
            this.btnSelect.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            this.btnSelect.Image = (Image)componentResourceManager.GetObject("btnSelect.Image");
            this.btnSelect.Location = new Point(603, 32);
            this.langRes1.SetLRSable(this.btnSelect, LRSOption.ContentAlignment);
            this.btnSelect.Name = "btnSelect";
            this.btnSelect.Size = new Size(128, 28);
            this.btnSelect.Style = eDotNetBarStyle.Office2007;
            this.btnSelect.TabIndex = 4;
            this.btnSelect.Text = "#Select";
            this.btnSelect.ToolTipText = "";
            base.AutoScaleDimensions = new SizeF(96f, 96f);
            base.Controls.Add(this.btnSelect);
            this.langRes1.SetLRSable(this, LRSOption.ContentAlignment);
            base.Name = "ActionSelect";
            base.Controls.SetChildIndex(this.btnSelect, 0);
            base.Controls.SetChildIndex(this.btnHide, 0);
            this.langRes1.EndInit();
            base.ResumeLayout(false);
        }

        public bool AllowMultiSelect
        {
            get
            {
                return this.pfc.AllowMultiSelect;
            }
            set
            {
                this.pfc.AllowMultiSelect = value;
            }
        }

        public override void PerformDefaultAction()
        {
            this.btnSelect.PerformClick();
        }

        public override void RefreshButtons()
        {
            this.btnSelect.Enabled = this.actDoc.ID > 0;
            // The enabled state is set before the base refresh, which handles the path box and the
            // close button.
            base.RefreshButtons();
        }

        protected internal override void BeforeHide()
        {
            // Drops any captured selection, so a dialog closed without selecting reports null
            // results.
            this.doc = null;
            this.docs = null;
            this.docIDs = null;
            this.docViewer = null;
        }

        protected virtual void OnSelect()
        {
            this.SetDocs();
            // The flag stops the later Closing handler from running BeforeHide and clearing what
            // SetDocs just stored.
            this.mHideActionPerformed = true;
            this.Form.Hide();
        }

        protected void SetDocs()
        {
            this.doc = this.actDoc;
            this.docs = new DBDocArray(false);
            this.docViewer = this.pfc.ActiveDocViewer;
            // The ID array is cloned, so later changes to the viewer's selection don't alter the
            // stored IDs.
            this.docIDs = (int[])this.pfc.ActiveDocViewer.SelectedIDs.Clone();
            foreach (int id in this.pfc.ActiveDocViewer.SelectedIDs)
            {
                try
                {
                    // Each selected ID is looked up in the viewer's data source. A lookup that
                    // throws is skipped, so docIDs can list more IDs than docs holds.
                    this.docs.Add(((AlleVia.SMAP.Base.I_DocEnumerable)(object)this.pfc.ActiveDocViewer.DataSource.DataSource)[id]);
                }
                catch (Exception)
                {
                }
            }
            // When no ID resolved, the current document becomes the only entry.
            if (this.docs.Count == 0)
            {
                this.docs.Add(this.doc);
            }
        }

        public DBDocument SelectedDocument
        {
            get
            {
                return this.doc;
            }
        }

        public DBDocArray SelectedDocuments
        {
            get
            {
                return this.docs;
            }
        }

        public int[] SelectedDocumentIDs
        {
            get
            {
                return this.docIDs;
            }
        }

        public I_DocumentListViewer SelectedViewer
        {
            get
            {
                return this.docViewer;
            }
        }

        public List<AlleVia.SMAP.Base.VirtualCharacteristic> GetSelectedVChars()
        {
            return this.pfc.GetSelectedVChars();
        }

        private void btnSelect_Click(object sender, EventArgs e)
        {
            this.OnSelect();
        }

        public override PFForm Form
        {
            get
            {
                return base.Form;
            }
            set
            {
                base.Form = value;
                // Unless the user asked for TopMost, every form assigned here is made not topmost.
                if (value != null && !this.mUserTopMostSetting)
                {
                    value.TopMost = false;
                }
            }
        }

        private void InitControlLayout()
        {
            // Puts btnSelect in front of the chain the base constructor built for btnHide, so
            // btnSelect is laid out first. Going vertical with ratio 1: btnSelect at 603 shrinks
            // by 88 and moves to 691, keeping its right edge at 731. btnHide at 469 moves by the
            // running total of 176 to 645, which keeps the original 6-pixel gap.
            this.firstButton = new LayoutButton(this.btnSelect, this.firstButton, true);
        }
    }
}
