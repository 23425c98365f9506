/*
 * A WinForms user control for placing an item in a visual navigation tree, by choosing a parent
 * node in ctrVisNav, an end segment, a thumbnail image and a preview code. Assigning Report stores
 * the edit report and calls RebindReport, which loads the navigation data for the report's
 * language, fills the fields from er.rowHeader and selects the parent node in the tree. Selecting
 * a node writes the parent text box, and that text change recomputes the end segment. UpdateReport
 * writes the joined VNC, image and preview code back to er.rowHeader and saves user nodes, so
 * Report must be assigned before it is called.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using AlleVia.Common.UserInterfaces.Controls;

using Microsoft.VisualBasic;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Base;
using AlleVia.Common;
using AlleVia.SMAP.Base.Controls;
using static AlleVia.SMAP.Base.FileServer;
using static AlleVia.SMAP.Base.LogMan;

namespace AlleVia.SMAP.BulkPartAdder

{
    public class VisNavEditor : ControlC, I_SingleLangConsumer
    {
        /// <summary>
        /// When false, OnPaint skips base painting so the control does not redraw.
        /// </summary>
        public bool Redraw = true;
        /// <summary>
        /// Navigation data for one language, created and replaced only by RebindReport, which
        /// disposes the previous instance when the language changes.
        /// </summary>
        EditVisNavReport repVisNav;
        /// <summary>
        /// Report whose rowHeader supplies the initial values and receives the edited ones; null
        /// until Report is assigned.
        /// </summary>
        protected SingleLangEditReport er;

        /// <summary>
        /// Handlers are attached after InitializeComponent because the controls do not exist before
        /// it; Load is attached first, which is safe because it fires later.
        /// </summary>
        public VisNavEditor()
        {
            this.Load += VisNavEditor_Load;
            InitializeComponent();
            ctrVisNav.SelectedVisualNodeChanged += ctrVisNav_SelectedVisualNodeChanged;
            pbxEndCat.DoubleClick += pbxEndCat_DoubleClick;
            btnEndImage.Click += btnEndImage_Click;
            txtVisNavCatParent.TextChanged += txtVisNavCatParent_TextChanged;
            btnPreviewCode.Click += btnPreviewCode_Click;
            txtPreviewCode.TextChanged += txtPreviewCode_TextChanged;
            txtPreviewCode.Leave += txtPreviewCode_Leave;

            // The navigation control logs through the application's shared log manager.
            ctrVisNav.lm = BulkPartApp.lm;


        }
        #region " Component Designer generated code "


        //Component overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }


        //Required by the Component Designer
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Component Designer
        //It can be modified using the Component Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.grbParentCat = new AlleVia.Common.UserInterfaces.Controls.GroupBoxC();
            this.ctrVisNav = new AlleVia.SMAP.Controls.EditVisNavControl();
            this.grbEndCat = new AlleVia.Common.UserInterfaces.Controls.GroupBoxC();
            this.txtVisNavCatEnd = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.btnEndImage = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.lblEndImage = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.txtEndImage = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.lblCatSpec = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.txtCatSpec = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.pbxEndCat = new System.Windows.Forms.PictureBox();
            this.txtVisNavCatParent = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.lblVisNavCat = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblEndDot = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.grbPreview = new AlleVia.Common.UserInterfaces.Controls.GroupBoxC();
            this.lblPreviewCode = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.btnPreviewCode = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.txtPreviewCode = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
            this.grbParentCat.SuspendLayout();
            this.grbEndCat.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbxEndCat)).BeginInit();
            this.grbPreview.SuspendLayout();
            this.SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.CallInEndInit = true;
            this.langRes1.ControlClass = "VisNavEditor";
            // 
            // grbParentCat
            // 
            this.grbParentCat.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grbParentCat.BackColor = System.Drawing.Color.Transparent;
            this.grbParentCat.Controls.Add(this.ctrVisNav);
            this.grbParentCat.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.grbParentCat.ForeColor = System.Drawing.Color.Black;
            this.grbParentCat.Location = new System.Drawing.Point(0, 4);
            this.langRes1.SetLRSable(this.grbParentCat, AlleVia.Common.LRSOption.LRSoDefault);
            this.grbParentCat.Name = "grbParentCat";
            this.grbParentCat.Size = new System.Drawing.Size(504, 199);
            this.grbParentCat.TabIndex = 0;
            this.grbParentCat.TabStop = false;
            this.grbParentCat.Text = "Parent category";
            // 
            // ctrVisNav
            // 
            this.ctrVisNav.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ctrVisNav.BackColor = System.Drawing.Color.Transparent;
            this.ctrVisNav.CurrentLevelVNC = null;
            this.ctrVisNav.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.ctrVisNav.Location = new System.Drawing.Point(8, 16);
            this.langRes1.SetLRSable(this.ctrVisNav, AlleVia.Common.LRSOption.LRSoIgnore);
            this.ctrVisNav.Name = "ctrVisNav";
            this.ctrVisNav.Size = new System.Drawing.Size(488, 177);
            this.ctrVisNav.TabIndex = 0;
            // 
            // grbEndCat
            // 
            this.grbEndCat.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grbEndCat.BackColor = System.Drawing.Color.Transparent;
            this.grbEndCat.Controls.Add(this.txtVisNavCatParent);
            this.grbEndCat.Controls.Add(this.lblVisNavCat);
            this.grbEndCat.Controls.Add(this.txtVisNavCatEnd);
            this.grbEndCat.Controls.Add(this.btnEndImage);
            this.grbEndCat.Controls.Add(this.lblEndImage);
            this.grbEndCat.Controls.Add(this.txtEndImage);
            this.grbEndCat.Controls.Add(this.lblCatSpec);
            this.grbEndCat.Controls.Add(this.txtCatSpec);
            this.grbEndCat.Controls.Add(this.pbxEndCat);
            this.grbEndCat.Controls.Add(this.lblEndDot);
            this.grbEndCat.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.grbEndCat.ForeColor = System.Drawing.Color.Black;
            this.grbEndCat.Location = new System.Drawing.Point(0, 209);
            this.langRes1.SetLRSable(this.grbEndCat, AlleVia.Common.LRSOption.LRSoDefault);
            this.grbEndCat.Name = "grbEndCat";
            this.grbEndCat.Size = new System.Drawing.Size(504, 140);
            this.grbEndCat.TabIndex = 1;
            this.grbEndCat.TabStop = false;
            this.grbEndCat.Text = "End category";
            // 
            // txtVisNavCatEnd
            // 
            this.txtVisNavCatEnd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtVisNavCatEnd.BackColor = System.Drawing.Color.White;
            this.txtVisNavCatEnd.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtVisNavCatEnd.DisabledBackColor = System.Drawing.Color.White;
            this.txtVisNavCatEnd.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.txtVisNavCatEnd.ForeColor = System.Drawing.Color.Black;
            this.txtVisNavCatEnd.Location = new System.Drawing.Point(432, 20);
            this.langRes1.SetLRSable(this.txtVisNavCatEnd, AlleVia.Common.LRSOption.LRSoIgnore);
            this.txtVisNavCatEnd.Name = "txtVisNavCatEnd";
            this.txtVisNavCatEnd.Size = new System.Drawing.Size(60, 20);
            this.txtVisNavCatEnd.TabIndex = 3;
            // 
            // btnEndImage
            // 
            this.btnEndImage.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnEndImage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnEndImage.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnEndImage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnEndImage.Location = new System.Drawing.Point(468, 111);
            this.langRes1.SetLRSable(this.btnEndImage, AlleVia.Common.LRSOption.LRSoIgnore);
            this.btnEndImage.Name = "btnEndImage";
            this.btnEndImage.Size = new System.Drawing.Size(24, 20);
            this.btnEndImage.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.btnEndImage.TabIndex = 8;
            this.btnEndImage.Text = "...";
            // 
            // lblEndImage
            // 
            this.lblEndImage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblEndImage.BackColor = System.Drawing.Color.Transparent;
            this.lblEndImage.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblEndImage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblEndImage.Location = new System.Drawing.Point(140, 93);
            this.langRes1.SetLRSable(this.lblEndImage, AlleVia.Common.LRSOption.LRSoDefault);
            this.lblEndImage.Name = "lblEndImage";
            this.lblEndImage.Size = new System.Drawing.Size(101, 16);
            this.lblEndImage.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.lblEndImage.TabIndex = 6;
            this.lblEndImage.Text = "Category thumbnail:";
            // 
            // txtEndImage
            // 
            this.txtEndImage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtEndImage.BackColor = System.Drawing.Color.White;
            this.txtEndImage.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtEndImage.DisabledBackColor = System.Drawing.Color.White;
            this.txtEndImage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.txtEndImage.ForeColor = System.Drawing.Color.Black;
            this.txtEndImage.Location = new System.Drawing.Point(140, 111);
            this.langRes1.SetLRSable(this.txtEndImage, AlleVia.Common.LRSOption.LRSoIgnore);
            this.txtEndImage.Name = "txtEndImage";
            this.txtEndImage.ReadOnly = true;
            this.txtEndImage.Size = new System.Drawing.Size(329, 15);
            this.txtEndImage.TabIndex = 7;
            // 
            // lblCatSpec
            // 
            this.lblCatSpec.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblCatSpec.BackColor = System.Drawing.Color.Transparent;
            this.lblCatSpec.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblCatSpec.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblCatSpec.Location = new System.Drawing.Point(140, 45);
            this.langRes1.SetLRSable(this.lblCatSpec, AlleVia.Common.LRSOption.LRSoDefault);
            this.lblCatSpec.Name = "lblCatSpec";
            this.lblCatSpec.Size = new System.Drawing.Size(80, 16);
            this.lblCatSpec.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.lblCatSpec.TabIndex = 4;
            this.lblCatSpec.Text = "Category name:";
            // 
            // txtCatSpec
            // 
            this.txtCatSpec.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtCatSpec.BackColor = System.Drawing.Color.White;
            this.txtCatSpec.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtCatSpec.DisabledBackColor = System.Drawing.Color.White;
            this.txtCatSpec.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.txtCatSpec.ForeColor = System.Drawing.Color.Black;
            this.txtCatSpec.Location = new System.Drawing.Point(140, 67);
            this.langRes1.SetLRSable(this.txtCatSpec, AlleVia.Common.LRSOption.LRSoIgnore);
            this.txtCatSpec.Name = "txtCatSpec";
            this.txtCatSpec.ReadOnly = true;
            this.txtCatSpec.Size = new System.Drawing.Size(352, 15);
            this.txtCatSpec.TabIndex = 5;
            // 
            // pbxEndCat
            // 
            this.pbxEndCat.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.pbxEndCat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pbxEndCat.Location = new System.Drawing.Point(8, 20);
            this.langRes1.SetLRSable(this.pbxEndCat, AlleVia.Common.LRSOption.LRSoIgnore);
            this.pbxEndCat.Name = "pbxEndCat";
            this.pbxEndCat.Size = new System.Drawing.Size(124, 112);
            this.pbxEndCat.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbxEndCat.TabIndex = 0;
            this.pbxEndCat.TabStop = false;
            // 
            // txtVisNavCatParent
            // 
            this.txtVisNavCatParent.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtVisNavCatParent.BackColor = System.Drawing.Color.White;
            this.txtVisNavCatParent.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtVisNavCatParent.DisabledBackColor = System.Drawing.Color.White;
            this.txtVisNavCatParent.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.txtVisNavCatParent.ForeColor = System.Drawing.Color.Black;
            this.txtVisNavCatParent.Location = new System.Drawing.Point(320, 20);
            this.langRes1.SetLRSable(this.txtVisNavCatParent, AlleVia.Common.LRSOption.LRSoIgnore);
            this.txtVisNavCatParent.Name = "txtVisNavCatParent";
            this.txtVisNavCatParent.ReadOnly = true;
            this.txtVisNavCatParent.Size = new System.Drawing.Size(104, 15);
            this.txtVisNavCatParent.TabIndex = 1;
            this.txtVisNavCatParent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblVisNavCat
            // 
            this.lblVisNavCat.BackColor = System.Drawing.Color.Transparent;
            this.lblVisNavCat.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblVisNavCat.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblVisNavCat.Location = new System.Drawing.Point(140, 20);
            this.langRes1.SetLRSable(this.lblVisNavCat, AlleVia.Common.LRSOption.LRSoDefault);
            this.lblVisNavCat.Name = "lblVisNavCat";
            this.lblVisNavCat.Size = new System.Drawing.Size(115, 16);
            this.lblVisNavCat.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.lblVisNavCat.TabIndex = 0;
            this.lblVisNavCat.Text = "Visual navigation code:";
            // 
            // lblEndDot
            // 
            this.lblEndDot.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblEndDot.BackColor = System.Drawing.Color.Transparent;
            this.lblEndDot.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblEndDot.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblEndDot.Location = new System.Drawing.Point(424, 24);
            this.langRes1.SetLRSable(this.lblEndDot, AlleVia.Common.LRSOption.LRSoIgnore);
            this.lblEndDot.Name = "lblEndDot";
            this.lblEndDot.Size = new System.Drawing.Size(6, 16);
            this.lblEndDot.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.lblEndDot.TabIndex = 2;
            this.lblEndDot.Text = ".";
            this.lblEndDot.TextAlignment = System.Drawing.StringAlignment.Center;
            // 
            // grbPreview
            // 
            this.grbPreview.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grbPreview.BackColor = System.Drawing.Color.Transparent;
            this.grbPreview.Controls.Add(this.lblPreviewCode);
            this.grbPreview.Controls.Add(this.btnPreviewCode);
            this.grbPreview.Controls.Add(this.txtPreviewCode);
            this.grbPreview.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.grbPreview.ForeColor = System.Drawing.Color.Black;
            this.grbPreview.Location = new System.Drawing.Point(0, 355);
            this.langRes1.SetLRSable(this.grbPreview, AlleVia.Common.LRSOption.LRSoDefault);
            this.grbPreview.Name = "grbPreview";
            this.grbPreview.Size = new System.Drawing.Size(504, 55);
            this.grbPreview.TabIndex = 2;
            this.grbPreview.TabStop = false;
            this.grbPreview.Text = "#Standard category preview";
            // 
            // lblPreviewCode
            // 
            this.lblPreviewCode.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblPreviewCode.AutoSize = false;
            this.lblPreviewCode.BackColor = System.Drawing.Color.Transparent;
            this.lblPreviewCode.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblPreviewCode.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.lblPreviewCode.Location = new System.Drawing.Point(8, 21);
            this.langRes1.SetLRSable(this.lblPreviewCode, AlleVia.Common.LRSOption.LRSoDefault);
            this.lblPreviewCode.Name = "lblPreviewCode";
            this.lblPreviewCode.Size = new System.Drawing.Size(130, 20);
            this.lblPreviewCode.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.lblPreviewCode.TabIndex = 0;
            this.lblPreviewCode.Text = "#Preview code:";
            // 
            // btnPreviewCode
            // 
            this.btnPreviewCode.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnPreviewCode.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnPreviewCode.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnPreviewCode.Enabled = false;
            this.btnPreviewCode.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.btnPreviewCode.Location = new System.Drawing.Point(468, 21);
            this.langRes1.SetLRSable(this.btnPreviewCode, AlleVia.Common.LRSOption.LRSoIgnore);
            this.btnPreviewCode.Name = "btnPreviewCode";
            this.btnPreviewCode.Size = new System.Drawing.Size(24, 20);
            this.btnPreviewCode.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeMobile2014;
            this.btnPreviewCode.TabIndex = 2;
            this.btnPreviewCode.Text = "...";
            // 
            // txtPreviewCode
            // 
            this.txtPreviewCode.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPreviewCode.BackColor = System.Drawing.Color.White;
            this.txtPreviewCode.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtPreviewCode.DisabledBackColor = System.Drawing.Color.White;
            this.txtPreviewCode.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.txtPreviewCode.ForeColor = System.Drawing.Color.Black;
            this.txtPreviewCode.Location = new System.Drawing.Point(140, 21);
            this.langRes1.SetLRSable(this.txtPreviewCode, AlleVia.Common.LRSOption.LRSoIgnore);
            this.txtPreviewCode.Name = "txtPreviewCode";
            this.txtPreviewCode.Size = new System.Drawing.Size(329, 15);
            this.txtPreviewCode.TabIndex = 1;
            // 
            // VisNavEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.Controls.Add(this.grbPreview);
            this.Controls.Add(this.grbParentCat);
            this.Controls.Add(this.grbEndCat);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.LRSoDefault);
            this.Name = "VisNavEditor";
            this.Size = new System.Drawing.Size(504, 410);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.grbParentCat.ResumeLayout(false);
            this.grbEndCat.ResumeLayout(false);
            this.grbEndCat.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbxEndCat)).EndInit();
            this.grbPreview.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        internal AlleVia.Common.UserInterfaces.Controls.GroupBoxC grbParentCat;
        internal AlleVia.Common.UserInterfaces.Controls.GroupBoxC grbEndCat;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtVisNavCatParent;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblVisNavCat;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtVisNavCatEnd;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnEndImage;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblEndImage;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtEndImage;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblCatSpec;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtCatSpec;
        internal System.Windows.Forms.PictureBox pbxEndCat;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblEndDot;
        private AlleVia.Common.UserInterfaces.Controls.GroupBoxC grbPreview;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblPreviewCode;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnPreviewCode;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtPreviewCode;
        internal AlleVia.SMAP.Controls.EditVisNavControl ctrVisNav;
        #endregion



#region "I_SingleLangConsumer"    

/// <summary>
/// Hidden from the designer so it is not serialized; assigning it rebinds every field to the new
/// report at once.
/// </summary>
[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public virtual SingleLangEditReport Report
        {
            get { return er; }
            set
            {
                er = value;
                RebindReport();
            }
        }
#endregion
    /// <summary>
    /// Honors Redraw by skipping base painting while it is false.
    /// </summary>
    protected override void OnPaint(PaintEventArgs e)
        {

            if (Redraw)
            {
                base.OnPaint(e);
            }
        }

        /// <summary>
        /// Called by the Report setter, so er is set here.
        /// </summary>
        public void RebindReport()
        {
            // Reloads from file only when nothing is loaded or the report's language differs, so
            // rebinding in the same language reuses the loaded data.
            if (repVisNav == null || repVisNav.LoadedLang != er.Lang)
            {
                if (repVisNav != null)
                    repVisNav.Dispose();
                repVisNav = new EditVisNavReport(er.Lang);
                repVisNav.LoadFromFile(false);
                ctrVisNav.DataSource = repVisNav;
                ctrVisNav.Rebind();
            }
            // Covers the case where the data is still current but the control's DataSource was
            // cleared.
            if (ctrVisNav.DataSource == null)
            {
                ctrVisNav.DataSource = repVisNav;
                ctrVisNav.Rebind();
            }

            txtCatSpec.Text = General.GetLastCat(er.rowHeader.strCatBranch);
            // Setting the parent fires txtVisNavCatParent_TextChanged, which sees an unchanged
            // parent and restores the stored end; the next line then sets the same end explicitly.
            txtVisNavCatParent.Text = VisNavHelper.GetNodeParent(er.rowHeader.strVNC);
            txtVisNavCatEnd.Text = VisNavHelper.GetNodeEnd(er.rowHeader.strVNC);

            // A null result means no user image exists for this VNC, so a preview extracted from
            // the source drawing is shown instead.
            string imgPath = VisNavHelper.FindNodeImagePath(er.rowHeader.strVNC, false); // only user nodes
            if (imgPath is null)
            {
                // if the directory node - show preview from VNC prefix 
                txtEndImage.Text = GetExtractPreview();
            }
            else
            {
                txtEndImage.Text = imgPath;
            }
            // Shows the template image when the chosen path does not point to an existing file.
            LoadImage();

            txtPreviewCode.Text = er.rowHeader.strPreviewCode;
            // The tree is set to the level above the parent so the parent appears as an item that
            // can be selected; an empty parent shows the root level. Any exception is swallowed so
            // a bad stored VNC does not block the rest of the binding.
            try
            {
                string vnc = VisNavHelper.GetNodeParent(er.rowHeader.strVNC);
                VisNavSet.VisualNodeRow row = repVisNav.GetNodeRowByVNC(vnc);
                if (Strings.Len(vnc) > 0)
                {
                    ctrVisNav.CurrentLevelVNC = VisNavHelper.GetNodeParent(vnc);
                }
                else
                {
                    ctrVisNav.CurrentLevelVNC = "";
                }
                ctrVisNav.Rebind();
                if (row is object)
                {

                    ctrVisNav.SelectedVisualNode = row;
                }
            }
            catch (Exception ex)
            {

            }


        }

        /// <summary>
        /// Returns false when CheckEnd rejects the end or the image change fails; the report is
        /// then left partly unchanged. CheckEnd runs only when the joined VNC differs from the
        /// stored one, but the image is applied whenever the VNC is non-empty.
        /// </summary>
        public bool UpdateReport(bool onPrev)
        {
            if (Strings.Len(VNC) > 0)
            {
                if (er.rowHeader.strVNC != VNC)
                {
                    if (!CheckEnd(txtVisNavCatEnd.Text))
                        return false;
                    er.rowHeader.strVNC = VNC;
                }
                if (!VisNavHelper.ChangeImage(txtEndImage.Text, er.rowHeader.strVNC, false))
                {
                    return false;
                }
            }
            // A blank code never overwrites the stored one, so clearing the box keeps the old
            // preview code.
            if (!(string.IsNullOrWhiteSpace(PreviewCode)))
            {
                er.rowHeader.strPreviewCode = PreviewCode;
            }
            // User nodes are saved even when the VNC is empty and only the preview code changed.
            repVisNav.SaveAllUserNodes();
            return true;
        }

        /// <summary>
        /// An empty result, as when the dialog is cancelled, leaves the path and image as they
        /// were.
        /// </summary>
        private async void OnChangeImage()
        {                 
            string path = await VisNavHelper.BrowseForVisNavImageAsync(txtEndImage.Text, this.FindForm());
            // Ok
            if (Strings.Len(path) > 0)
            {
                // change the installed image
                txtEndImage.Text = path;
                LoadImage();
            }
        }

        /// <summary>
        /// Validates the end segment alone, but checks for an existing node with the full joined
        /// VNC; the user may confirm reuse of an existing node.
        /// </summary>
        private bool CheckEnd(string evc)
        {
           
            if (!VisNavHelper.IsValidVNC(evc)  || !VisNavHelper.IsUserNode(evc))
            {
                MsgBox.Create().Show(LocalLRS.GetStr("strInvalidUserNode"), MessageBoxIcon.Exclamation, LogMan.strApp);
                return false;
            }
            if (repVisNav.UserNodeExists(VNC))
            {
                if (MsgBox.Create().Show(LocalLRS.GetStr("strUserNodeAlreadyExist"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, LogMan.strApp)
                    != DialogResult.Yes)
                {
                    return false;
                }
                
            }
            return true;
        }

        private void btnEndImage_Click(object sender, System.EventArgs e)
        {
            OnChangeImage();
        }

        /// <summary>
        /// Starts the chain: the new parent text triggers txtVisNavCatParent_TextChanged, which
        /// picks the end segment.
        /// </summary>
        private void ctrVisNav_SelectedVisualNodeChanged(object sender, System.EventArgs e)
        {
            txtVisNavCatParent.Text = ctrVisNav.SelectedNodeVNC;
        }

        /// <summary>
        /// Going back to the stored parent restores the original end, so the existing node is kept
        /// rather than a new one being allocated.
        /// </summary>
        private void txtVisNavCatParent_TextChanged(object sender, System.EventArgs e)
        {
            if (VisNavHelper.GetNodeParent(er.rowHeader.strVNC) == txtVisNavCatParent.Text)
            {
                // unchanged - restore
                txtVisNavCatEnd.Text = VisNavHelper.GetNodeEnd(er.rowHeader.strVNC);
            }
            else
            {
                // changed - calc a new end
                txtVisNavCatEnd.Text = VisNavHelper.NewEndUserNode(txtVisNavCatParent.Text);
            }

        }
        /// <summary>
        /// Releases the displayed bitmap and clears the box; failures while disposing are ignored.
        /// </summary>
        private void DisposeImage()
        {
            if (pbxEndCat.Image is object)
            {
                try
                {
                    pbxEndCat.Image.Dispose();
                    pbxEndCat.Image = null;
                }
                catch (Exception ex)
                {
                    
                }
            }
        }
        /// <summary>
        /// Falls back to the template image whenever the path is empty or the file is missing.
        /// </summary>
        private void LoadImage()
        {
            if (FileServer.FileExists(txtEndImage.Text))
            {
                pbxEndCat.Image = FileServer.ReadBitmap(txtEndImage.Text);
            }
            else
            {
                pbxEndCat.Image = FileServer.ReadBitmap(VisNavHelper.ImageTemplatePath);
            }
        }

        /// <summary>
        /// Uses the first source document when extending an existing one, taking its SourceFP when
        /// its status is UTILIZED, and otherwise the path of the variable with id 0. Any failure,
        /// such as a missing source or no extractable preview, returns the template path instead of
        /// throwing.
        /// </summary>
        protected virtual string GetExtractPreview()
        {
            try
            {
                string sourceFilepath = null;
                if (er.Mapping == InputMappingType.ExtendExisting)
                {
                    AlleVia.SMAP.Document.StdDocument doc = er.SourceFiles.GetByIndex(0) as StdDocument;
                    if (doc.StatusID == STATUS.UTILIZED)
                        // document is a copy, use the source file
                        sourceFilepath = ((DBDocument)doc).SourceFP;
                    else
                        sourceFilepath = doc.FilePath;

                }
                else
                {
                    sourceFilepath = er.DataSource.VarDef.FindByidVar(0).strPath;
                }

                System.Drawing.Bitmap bmp = Base.Utils.ExtractPreview(sourceFilepath, 0, 0);
                // A fixed name in the temp folder, so each extraction overwrites the previous one.
                string s = FileServer.BuildPath(FileServer.GetTempDirectory(), "VisNavPreview.png");

                // extraction from the first variant 
                FileServer.WriteBitmap(bmp, s, System.Drawing.Imaging.ImageFormat.Png);
                bmp.Dispose();

                return s;
            }
            catch (Exception e)
            {
                return VisNavHelper.ImageTemplatePath; ;
            }
        }

        /// <summary>
        /// Double-clicking the image replaces any chosen thumbnail with a freshly extracted
        /// preview.
        /// </summary>
        private void pbxEndCat_DoubleClick(object sender, System.EventArgs e)
        {
            try
            {
                txtEndImage.Text = GetExtractPreview();
                LoadImage();
            }
            catch (Exception ex)
            {
                ((LogMan)BulkPartApp.lm).Log(ex, LOG_MODE.BOX);
            }
        }



        /// <summary>
        /// Joins parent and end with a dot; parent "A.B" and end "7" give "A.B.7", while an empty
        /// parent gives just "7" with no leading dot.
        /// </summary>
        public string VNC
        {
            get
            {
                string s; s = txtVisNavCatParent.Text;
                if (Strings.Len(s) > 0) s += ".";
                s += txtVisNavCatEnd.Text;
                return s;
            }
        }

        public string PreviewCode
        {
            get
            {
                return txtPreviewCode.Text;
            }
        }

        /// <summary>
        /// Copies the chosen drawing into the standard folder's Previews2 subfolder under the
        /// preview code, e.g. code "X12" becomes "X12_1.dxf"; an existing file is replaced only
        /// after the user answers Yes.
        /// </summary>
        private void btnPreviewCode_Click(object sender, System.EventArgs e)
        {
            try
            {
                BrowseDialog d = new BrowseDialog();
                d.Title = Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "peSelectPreview", "#<peSelectPreview>"];
                d.Filter = Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "peDrawings", "#<peDrawings>"];
                if (d.ShowDialog(BROWSE_STYLE.OPEN, this.FindForm()) == DialogResult.OK)
                {
                    string s = FileServer.BuildPath(Settings.StandardFolder, "Previews2");
                    s = FileServer.BuildPath(s, txtPreviewCode.Text + "_1.dxf");
                    if (FileServer.FileExists(s))
                    {
                        if (Interaction.MsgBox(Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "pePreviewOverwrite", "#<pePreviewOverwrite>"], MsgBoxStyle.YesNo | MsgBoxStyle.Question, LogMan.strApp) != MsgBoxResult.Yes)
                            return;
                    }
                    FileServer.Copy(d.FileName, s, true);
                }
            }
            catch (Exception ex)
            {
                ((LogMan)BulkPartApp.lm).Log(ex, LOG_MODE.BOX);
            }
        }

        /// <summary>
        /// The target file name is built from the code, so the button is enabled only while a code
        /// is present.
        /// </summary>
        private void txtPreviewCode_TextChanged(object sender, System.EventArgs e)
        {
            btnPreviewCode.Enabled = txtPreviewCode.TextLength > 0;
        }

        /// <summary>
        /// Checks the code as a path part; on failure the stored code from the report is restored,
        /// and an empty code is not checked.
        /// </summary>
        private void txtPreviewCode_Leave(object sender, System.EventArgs e)
        {
            if (txtPreviewCode.ReadOnly)
                return;
            if (er is null)
                return;
            try
            {
                if (txtPreviewCode.TextLength > 0)
                    FileServer.ValidatePathPart(txtPreviewCode.Text, Language.PORTUGUES);
            }
            catch (Exception ex)
            {
                ((LogMan)BulkPartApp.lm).Log(Singleton<LRS>.Instance["peInvalidPreviewCode", "#<peInvalidPreviewCode>"] + "\r\n" + ex.Message, MsgBoxStyle.Exclamation, LOG_MODE.BOX);
                txtPreviewCode.Text = er.rowHeader.strPreviewCode;
            }
        }

        /// <summary>
        /// Matches the browse buttons' height to their text boxes, whose height is known once the
        /// control loads.
        /// </summary>
        private void VisNavEditor_Load(object sender, System.EventArgs e)
        {
            btnEndImage.Height = txtEndImage.Height;
            btnPreviewCode.Height = txtPreviewCode.Height;
        }
    }
}
