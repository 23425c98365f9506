/*
 * Edits the header data of one part stream held by an EditReport: whether the part has SMAP
 * information, its category, visual navigation category, part name, file name, version, priority,
 * date and preview code. The Report setter hooks the report's header-change and reject events and
 * hands the same report to a category form and a visual-navigation form, to which LoadData,
 * SetMode, UpdateView and SaveData each forward. LoadData copies er.ss into the controls while
 * bCodeChange is raised, so the checkbox handler ignores those programmatic changes. SetMode
 * stores the edit mode and then calls UpdateView, which enables fields by mode and by whether a
 * category path exists. User edits flow back into er.ss through per-control event handlers, and
 * Validate checks the stream before saving. Report must be set before LoadData, SetMode or
 * Validate, because they dereference er without a null check.
 */
namespace AlleVia.SMAP.PartEditor
{
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Windows.Forms;
    using AlleVia.Common;
    using AlleVia.Common.Streams;
    using AlleVia.Common.UserInterfaces.Controls;
    using AlleVia.SMAP.Base;
    using AlleVia.SMAP.Base.Controls;
    using AlleVia.SMAP.Base.DB;
    using AlleVia.SMAP.GUIDS;
    using AlleVia.SMAP.Document;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;

    /// <summary>
    /// User control implementing I_EditControl, so the part editor can drive it through LoadData,
    /// SetMode, UpdateView, Validate and SaveData.
    /// </summary>
    public class StreamHeaderEdit : ControlC, I_EditControl
    {
        /// <summary>
        /// Combo item index i-1 holds priority i, an offset of one that LoadData and
        /// cmbPriority_SelectedIndexChanged both rely on.
        /// </summary>
        public StreamHeaderEdit()
        {
            this.Resize += new EventHandler(StreamHeaderEdit_Resize);
            this.Load += new EventHandler(ctrEditStreamHeader_Load);
            InitializeComponent();
            // Control events are wired only after InitializeComponent, because the controls do not
            // exist before it runs.
            this.chkSmapInfo.CheckedChanged += new EventHandler(chkSmapInfo_CheckedChanged);
            this.btnPreviewCode.Click += new EventHandler(btnPreviewCode_Click);
            this.btnVisNav.Click += new EventHandler(btnVisNav_Click);
            this.btnSelectCat.Click += new EventHandler(btnSelectCat_Click);
            this.dtpDate.ValueChanged += new EventHandler(dtpDate_ValueChanged);
            this.cmbPriority.SelectedIndexChanged += new EventHandler(cmbPriority_SelectedIndexChanged);
            this.txtVersion.Leave += new EventHandler(txtVersion_Leave);
            this.txtVersion.KeyPress += new KeyPressEventHandler(txtVersion_KeyPress);
            this.txtFileName.DoubleClick += new EventHandler(txtFileName_DoubleClick);
            this.txtPartName.TextChanged += new EventHandler(txtPartName_TextChanged);

            // The child forms are created here because the Report setter and every forwarding
            // method use them without a null check.
            this.frmCat = new CategoryForm();
            this.frmVisNavCat = new VisNavForm();
            // Ten entries are added, so LoadData expects a stream priority from 1 to 10.
            for (int i = 1; i <= 10; i++)
            {
                try
                {
                    cmbPriority.Items.Add(DBCache.Priorities.GetPriorityStr(i));
                }
                catch (Exception ex)
                {
                    // If the cached priority text cannot be read, a localized generic label with
                    // the number is shown instead, which keeps the index mapping intact.
                    cmbPriority.Items.Add(LocalLRS.GetStr("strPriority") + " " + i);
                }
            }
        }

        /** <summary>Release the form's ressources.</summary>
            <param name="disposing">Indicates if the object is beeing called interactively.
                Otherwise it is called by GC or from external code.</param>
        */
        protected override void Dispose(bool disposing)
        {
            // frmCat is disposed and cleared whether or not disposing is true, before the designer
            // container is released.
            if (frmCat is object)
            {
                frmCat.Dispose();
                frmCat = null;
            }
            if (disposing)
            {
                if (components is object)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout at a base size of 424x256; ResizeControls later recomputes the widths
        /// and positions of the version, priority, date and visual-navigation fields. The file
        /// name, category and visual-navigation boxes are read-only, so they change only through
        /// code and dialogs. The preview button starts disabled and the SMAP checkbox starts
        /// checked.
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.dtpDate = new System.Windows.Forms.DateTimePicker();
            this.lblDate = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.cmbPriority = new AlleVia.Common.UserInterfaces.Controls.ComboC();
            this.lblPriority = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.txtVersion = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.lblVersion = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.lblFile = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.txtFileName = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.lblName = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.txtPartName = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.lblCategory = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.txtCategory = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.btnSelectCat = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.ttpEdit = new System.Windows.Forms.ToolTip(this.components);
            this.btnVisNav = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.lblVisNav = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.txtVisNav = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.chkSmapInfo = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
            this.btnPreviewCode = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
            this.lblPreviewCode = new AlleVia.Common.UserInterfaces.Controls.LabelC();
            this.txtPreviewCode = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
            this.pnlMain = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
            ((System.ComponentModel.ISupportInitialize)this.langRes1).BeginInit();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.CallInEndInit = true;
            this.langRes1.ControlClass = "StreamHeaderEdit";
            // 
            // dtpDate
            // 
            this.dtpDate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.dtpDate.Location = new System.Drawing.Point(282, 225);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.dtpDate, LRSOption.Dynamic);
            this.dtpDate.Name = "dtpDate";
            this.dtpDate.Size = new System.Drawing.Size(139, 21);
            this.dtpDate.TabIndex = 19;
            // 
            // lblDate
            // 
            this.lblDate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblDate.BackColor = System.Drawing.Color.Transparent;
            this.lblDate.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblDate.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.lblDate.Location = new System.Drawing.Point(282, 209);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.lblDate, LRSOption.Static);
            this.lblDate.Name = "lblDate";
            this.lblDate.Size = new System.Drawing.Size(29, 16);
            this.lblDate.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblDate.TabIndex = 16;
            this.lblDate.Text = "Date:";
            // 
            // cmbPriority
            // 
            this.cmbPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbPriority.FlatStyle = System.Windows.Forms.FlatStyle.Standard;
            this.cmbPriority.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.cmbPriority.ForeColor = System.Drawing.Color.Black;
            this.cmbPriority.ItemHeight = 13;
            this.cmbPriority.Location = new System.Drawing.Point(144, 225);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.cmbPriority, LRSOption.Dynamic);
            this.cmbPriority.MaxDropDownItems = 10;
            this.cmbPriority.Name = "cmbPriority";
            this.cmbPriority.Size = new System.Drawing.Size(132, 21);
            this.cmbPriority.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.cmbPriority.TabIndex = 18;
            // 
            // lblPriority
            // 
            this.lblPriority.BackColor = System.Drawing.Color.Transparent;
            this.lblPriority.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblPriority.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.lblPriority.Location = new System.Drawing.Point(140, 209);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.lblPriority, LRSOption.Static);
            this.lblPriority.Name = "lblPriority";
            this.lblPriority.Size = new System.Drawing.Size(41, 16);
            this.lblPriority.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblPriority.TabIndex = 15;
            this.lblPriority.Text = "Priority:";
            // 
            // txtVersion
            // 
            this.txtVersion.BackColor = System.Drawing.Color.White;
            this.txtVersion.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtVersion.DisabledBackColor = System.Drawing.Color.White;
            this.txtVersion.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.txtVersion.ForeColor = System.Drawing.Color.Black;
            this.txtVersion.Location = new System.Drawing.Point(7, 225);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.txtVersion, LRSOption.Dynamic);
            this.txtVersion.Name = "txtVersion";
            this.txtVersion.Size = new System.Drawing.Size(131, 15);
            this.txtVersion.TabIndex = 17;
            // 
            // lblVersion
            // 
            this.lblVersion.BackColor = System.Drawing.Color.Transparent;
            this.lblVersion.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblVersion.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.lblVersion.Location = new System.Drawing.Point(7, 209);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.lblVersion, LRSOption.Static);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(42, 16);
            this.lblVersion.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblVersion.TabIndex = 14;
            this.lblVersion.Text = "Version:";
            // 
            // lblFile
            // 
            this.lblFile.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.lblFile.BackColor = System.Drawing.Color.Transparent;
            this.lblFile.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblFile.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.lblFile.Location = new System.Drawing.Point(7, 165);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.lblFile, LRSOption.Static);
            this.lblFile.Name = "lblFile";
            this.lblFile.Size = new System.Drawing.Size(53, 16);
            this.lblFile.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblFile.TabIndex = 12;
            this.lblFile.Text = "File name:";
            // 
            // txtFileName
            // 
            this.txtFileName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.txtFileName.BackColor = System.Drawing.Color.White;
            this.txtFileName.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtFileName.DisabledBackColor = System.Drawing.Color.White;
            this.txtFileName.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.txtFileName.ForeColor = System.Drawing.Color.Black;
            this.txtFileName.Location = new System.Drawing.Point(7, 181);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.txtFileName, LRSOption.Dynamic);
            this.txtFileName.Name = "txtFileName";
            this.txtFileName.ReadOnly = true;
            this.txtFileName.Size = new System.Drawing.Size(414, 15);
            this.txtFileName.TabIndex = 13;
            // 
            // lblName
            // 
            this.lblName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.lblName.BackColor = System.Drawing.Color.Transparent;
            this.lblName.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblName.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.lblName.Location = new System.Drawing.Point(7, 121);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.lblName, LRSOption.Static);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(56, 16);
            this.lblName.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblName.TabIndex = 10;
            this.lblName.Text = "Part name:";
            // 
            // txtPartName
            // 
            this.txtPartName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.txtPartName.BackColor = System.Drawing.Color.White;
            this.txtPartName.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtPartName.DisabledBackColor = System.Drawing.Color.White;
            this.txtPartName.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.txtPartName.ForeColor = System.Drawing.Color.Black;
            this.txtPartName.Location = new System.Drawing.Point(7, 137);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.txtPartName, LRSOption.Dynamic);
            this.txtPartName.Name = "txtPartName";
            this.txtPartName.Size = new System.Drawing.Size(414, 15);
            this.txtPartName.TabIndex = 11;
            // 
            // lblCategory
            // 
            this.lblCategory.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.lblCategory.BackColor = System.Drawing.Color.Transparent;
            this.lblCategory.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblCategory.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.lblCategory.Location = new System.Drawing.Point(7, 33);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.lblCategory, LRSOption.Static);
            this.lblCategory.Name = "lblCategory";
            this.lblCategory.Size = new System.Drawing.Size(50, 16);
            this.lblCategory.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblCategory.TabIndex = 1;
            this.lblCategory.Text = "Category:";
            // 
            // txtCategory
            // 
            this.txtCategory.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.txtCategory.BackColor = System.Drawing.Color.White;
            this.txtCategory.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtCategory.DisabledBackColor = System.Drawing.Color.White;
            this.txtCategory.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.txtCategory.ForeColor = System.Drawing.Color.Black;
            this.txtCategory.Location = new System.Drawing.Point(7, 49);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.txtCategory, LRSOption.Dynamic);
            this.txtCategory.Name = "txtCategory";
            this.txtCategory.ReadOnly = true;
            this.txtCategory.Size = new System.Drawing.Size(389, 15);
            this.txtCategory.TabIndex = 2;
            // 
            // btnSelectCat
            // 
            this.btnSelectCat.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnSelectCat.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSelectCat.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnSelectCat.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.btnSelectCat.Location = new System.Drawing.Point(397, 49);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.btnSelectCat, LRSOption.Dynamic);
            this.btnSelectCat.Name = "btnSelectCat";
            this.btnSelectCat.Size = new System.Drawing.Size(24, 21);
            this.btnSelectCat.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnSelectCat.TabIndex = 3;
            this.btnSelectCat.Text = "...";
            // 
            // ttpEdit
            // 
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.ttpEdit, LRSOption.Static);
            // 
            // btnVisNav
            // 
            this.btnVisNav.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnVisNav.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnVisNav.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.btnVisNav.Location = new System.Drawing.Point(251, 93);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.btnVisNav, LRSOption.Dynamic);
            this.btnVisNav.Name = "btnVisNav";
            this.btnVisNav.Size = new System.Drawing.Size(24, 21);
            this.btnVisNav.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnVisNav.TabIndex = 7;
            this.btnVisNav.Text = "...";
            // 
            // lblVisNav
            // 
            this.lblVisNav.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.lblVisNav.BackColor = System.Drawing.Color.Transparent;
            this.lblVisNav.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblVisNav.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.lblVisNav.Location = new System.Drawing.Point(7, 77);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.lblVisNav, LRSOption.Static);
            this.lblVisNav.Name = "lblVisNav";
            this.lblVisNav.Size = new System.Drawing.Size(134, 16);
            this.lblVisNav.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblVisNav.TabIndex = 4;
            this.lblVisNav.Text = "Visual navigation category:";
            // 
            // txtVisNav
            // 
            this.txtVisNav.BackColor = System.Drawing.Color.White;
            this.txtVisNav.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtVisNav.DisabledBackColor = System.Drawing.Color.White;
            this.txtVisNav.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.txtVisNav.ForeColor = System.Drawing.Color.Black;
            this.txtVisNav.Location = new System.Drawing.Point(7, 93);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.txtVisNav, LRSOption.Dynamic);
            this.txtVisNav.Name = "txtVisNav";
            this.txtVisNav.ReadOnly = true;
            this.txtVisNav.ShortcutsEnabled = false;
            this.txtVisNav.Size = new System.Drawing.Size(243, 15);
            this.txtVisNav.TabIndex = 6;
            // 
            // chkSmapInfo
            // 
            this.chkSmapInfo.BackColor = System.Drawing.Color.Transparent;
            this.chkSmapInfo.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.chkSmapInfo.Checked = true;
            this.chkSmapInfo.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkSmapInfo.CheckValue = "Y";
            this.chkSmapInfo.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.chkSmapInfo.Location = new System.Drawing.Point(8, 7);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.chkSmapInfo, LRSOption.Static);
            this.chkSmapInfo.Name = "chkSmapInfo";
            this.chkSmapInfo.Size = new System.Drawing.Size(55, 16);
            this.chkSmapInfo.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.chkSmapInfo.TabIndex = 0;
            this.chkSmapInfo.Text = "Enable";
            // 
            // btnPreviewCode
            // 
            this.btnPreviewCode.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnPreviewCode.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnPreviewCode.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnPreviewCode.Enabled = false;
            this.btnPreviewCode.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.btnPreviewCode.Location = new System.Drawing.Point(397, 93);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.btnPreviewCode, LRSOption.Dynamic);
            this.btnPreviewCode.Name = "btnPreviewCode";
            this.btnPreviewCode.Size = new System.Drawing.Size(24, 21);
            this.btnPreviewCode.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnPreviewCode.TabIndex = 9;
            this.btnPreviewCode.Text = "...";
            // 
            // lblPreviewCode
            // 
            this.lblPreviewCode.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblPreviewCode.BackColor = System.Drawing.Color.Transparent;
            this.lblPreviewCode.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.lblPreviewCode.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.lblPreviewCode.Location = new System.Drawing.Point(282, 77);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.lblPreviewCode, LRSOption.Static);
            this.lblPreviewCode.Name = "lblPreviewCode";
            this.lblPreviewCode.Size = new System.Drawing.Size(71, 16);
            this.lblPreviewCode.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.lblPreviewCode.TabIndex = 5;
            this.lblPreviewCode.Text = "Preview code:";
            // 
            // txtPreviewCode
            // 
            this.txtPreviewCode.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPreviewCode.BackColor = System.Drawing.Color.White;
            this.txtPreviewCode.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtPreviewCode.DisabledBackColor = System.Drawing.Color.White;
            this.txtPreviewCode.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.txtPreviewCode.ForeColor = System.Drawing.Color.Black;
            this.txtPreviewCode.Location = new System.Drawing.Point(282, 93);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.txtPreviewCode, LRSOption.Pastable);
            this.txtPreviewCode.Name = "txtPreviewCode";
            this.txtPreviewCode.Size = new System.Drawing.Size(114, 15);
            this.txtPreviewCode.TabIndex = 8;
            // 
            // pnlMain
            // 
            this.pnlMain.CanvasColor = System.Drawing.SystemColors.Control;
            this.pnlMain.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.pnlMain.Controls.Add(this.btnPreviewCode);
            this.pnlMain.Controls.Add(this.lblDate);
            this.pnlMain.Controls.Add(this.lblPreviewCode);
            this.pnlMain.Controls.Add(this.dtpDate);
            this.pnlMain.Controls.Add(this.txtPreviewCode);
            this.pnlMain.Controls.Add(this.txtVersion);
            this.pnlMain.Controls.Add(this.chkSmapInfo);
            this.pnlMain.Controls.Add(this.lblVersion);
            this.pnlMain.Controls.Add(this.btnVisNav);
            this.pnlMain.Controls.Add(this.cmbPriority);
            this.pnlMain.Controls.Add(this.lblVisNav);
            this.pnlMain.Controls.Add(this.lblPriority);
            this.pnlMain.Controls.Add(this.txtVisNav);
            this.pnlMain.Controls.Add(this.txtFileName);
            this.pnlMain.Controls.Add(this.btnSelectCat);
            this.pnlMain.Controls.Add(this.txtPartName);
            this.pnlMain.Controls.Add(this.lblCategory);
            this.pnlMain.Controls.Add(this.lblFile);
            this.pnlMain.Controls.Add(this.txtCategory);
            this.pnlMain.Controls.Add(this.lblName);
            this.pnlMain.DisabledBackColor = System.Drawing.Color.Empty;
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(238));
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this.pnlMain, LRSOption.Dynamic);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(424, 256);
            this.pnlMain.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.pnlMain.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.pnlMain.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.pnlMain.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.pnlMain.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.pnlMain.Style.GradientAngle = 90;
            this.pnlMain.TabIndex = 0;
            this.pnlMain.Text = "AbsolutePanelC1";
            // 
            // StreamHeaderEdit
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96.0f, 96.0f);
            this.Controls.Add(this.pnlMain);
            this.langRes1.SetLRSable((System.ComponentModel.IComponent)this, LRSOption.Static);
            this.Name = "StreamHeaderEdit";
            this.Size = new System.Drawing.Size(424, 256);
            ((System.ComponentModel.ISupportInitialize)this.langRes1).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            this.ResumeLayout(false);
        }

        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Controls are internal, so other classes in the same assembly can reach them.
        /// </summary>
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblName;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtPartName;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblFile;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtFileName;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblVersion;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtVersion;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblPriority;
        internal AlleVia.Common.UserInterfaces.Controls.ComboC cmbPriority;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblDate;
        internal System.Windows.Forms.DateTimePicker dtpDate;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblCategory;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtCategory;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnSelectCat;
        internal System.Windows.Forms.ToolTip ttpEdit;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnVisNav;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblVisNav;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtVisNav;
        internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnPreviewCode;
        internal AlleVia.Common.UserInterfaces.Controls.LabelC lblPreviewCode;
        internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtPreviewCode;
        internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC pnlMain;
        internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkSmapInfo;

        #region "--- UpdateView"
        /// <summary>
        /// The setter unsubscribes from the previous report before replacing it, so an old report
        /// no longer calls LoadData. It then passes the new value, even null, to both child forms.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual EditReport Report
        {
            get
            {
                return er;
            }

            set
            {
                if (er is object)
                {
                    er.HeaderChanged -= LoadData;
                    er.RejectChanges -= er_RejectChanges;
                }
                er = value;
                if (er is object)
                {
                    er.RejectChanges += er_RejectChanges;
                    er.HeaderChanged += LoadData;
                }
                frmCat.Report = er;
                frmVisNavCat.Report = er;
            }
        }
        protected EditReport er;
        /// <summary>
        /// Last mode passed to SetMode. It is compared with &gt;= against EDIT_MODE values, so the
        /// order of that enum decides which fields are editable.
        /// </summary>
        private EDIT_MODE em;
        private CategoryForm frmCat;
        private VisNavForm frmVisNavCat;
        /// <summary>
        /// Called when the report rejects its changes; only the two helper caches are reset here,
        /// not the controls.
        /// </summary>
        private void er_RejectChanges()
        {
            VisNavHelper.RejectChanges();
            CatVerAlias.RejectChanges();
        }       
        /// <summary>
        /// Also runs whenever the report raises HeaderChanged. bCodeChange stays true for the whole
        /// fill, so the chkSmapInfo.Checked assignments do not open the category dialog or the
        /// removal prompt.
        /// </summary>
        public void LoadData()
        {
            bCodeChange = true;
            if (er.ss is null)
            {
                chkSmapInfo.Checked = false;
                txtCategory.Text = LRS.Instance["AlleVia.SMAP.PartEditor", "peNoActualCategory", "#<peNoActualCategory>"];
                txtVisNav.Text = LRS.Instance["AlleVia.SMAP.PartEditor", "peNoActualCategory", "#<peNoActualCategory>"];
                txtPartName.Text = "";
                txtFileName.Text = "";
                cmbPriority.SelectedIndex = 0;
                txtVersion.Text = "";
                dtpDate.Value = DateTime.Now;
                ttpEdit.SetToolTip(txtCategory, "");
                txtPreviewCode.Text = "";
            }
            else
            {
                SingleStream ss = er.ss; // Source Stream
                chkSmapInfo.Checked = true;
                txtPartName.Text = ss.LD().strPartName;
                txtFileName.Text = ss.LD().strPartFileName;
                // The priority maps to a combo index; for example, priority 3 selects index 2.
                cmbPriority.SelectedIndex = ss.SD.nPriority - 1;
                txtVersion.Text = ss.SH.strPartVersion;
                dtpDate.Value = ss.SH.dtPartDate;
                // A valid navigation code shows its localized path and an invalid one shows the
                // placeholder. If validation throws, the raw code is shown, and the tooltip always
                // carries the raw code.
                try
                {
                    if (VisNavHelper.IsValidVNC(ss.SH.strVisNavCat))
                    {
                        txtVisNav.Text = ss.LH().strVisNavPath;
                    }
                    else
                    {
                        txtVisNav.Text = LRS.Instance["AlleVia.SMAP.PartEditor", "peNoActualCategory", "#<peNoActualCategory>"];
                    }
                }
                catch (Exception ex)
                {
                    txtVisNav.Text = ss.SH.strVisNavCat;
                }

                ttpEdit.SetToolTip(txtVisNav, ss.SH.strVisNavCat);
                // Uses the category path in the current language and falls back to the default
                // language when that path is empty.
                if (Strings.Len(ss.LH().strCatPath) > 0)
                {
                    txtCategory.Text = ss.LH().strCatPath;
                }
                else
                {
                    txtCategory.Text = ss.LH(Settings.DefaultLanguage).strCatPath;
                }
                ttpEdit.SetToolTip(txtCategory, ss.LH().strCatSpec);
                txtPreviewCode.Text = ss.SH.strPreviewCode;
            }
            frmCat.LoadData();
            frmVisNavCat.LoadData();
            bCodeChange = false;
        }
        /// <summary>
        /// Always false.
        /// </summary>
        public bool ReloadOnSwitch
        {
            get
            {
                return false;
            }
        }
        /// <summary>
        /// The SMAP checks read er.pt, while the pt argument is only forwarded to the child forms.
        /// </summary>
        public virtual void SetMode(EDIT_MODE em, PART_TYPE pt)
        {
            this.em = em;
            if (er.ss is null)
            {
                bCodeChange = true;
                // Only when no stream exists is the box set, and it is ticked when the mode is at
                // least EDIT_REPLACING and the part type has the VAL_SMAP flag. For example, with
                // VAL_SMAP set and EDIT_REPLACING, it becomes checked.
                chkSmapInfo.Checked = (Convert.ToBoolean(em >= EDIT_MODE.EDIT_REPLACING) & (er.pt & PART_TYPE.VAL_SMAP) == PART_TYPE.VAL_SMAP);
                bCodeChange = false;
            }
            // When VAL_SMAP is set the box is disabled, so required SMAP information cannot be
            // unticked. Otherwise it is editable from EDIT_REPLACING up.
            chkSmapInfo.Enabled = (em >= EDIT_MODE.EDIT_REPLACING & (er.pt & PART_TYPE.VAL_SMAP) != PART_TYPE.VAL_SMAP);
            frmCat.SetMode(em, pt);
            frmVisNavCat.SetMode(em, pt);
            UpdateView();
        }
        /// <summary>
        /// Splits the file-name width into three equal columns. With Left 7 and Width 414, nw =
        /// (414 - 14) / 3 = 133, the priority column starts at 147 and the date column at 288. The
        /// navigation button is then right-aligned to the priority column's edge at 280, at Left
        /// 256, and the navigation box fills 7 to 256.
        /// </summary>
        private void ResizeControls()
        {
            int nw = (txtFileName.Width - 2 * txtFileName.Left) / 3;
            txtVersion.Width = nw;
            cmbPriority.Width = nw;
            dtpDate.Width = nw;
            dtpDate.Left = txtFileName.Left + txtFileName.Width - nw;
            cmbPriority.Left = (txtVersion.Left + nw) + txtFileName.Left;
            lblDate.Left = dtpDate.Left;
            lblPriority.Left = cmbPriority.Left;
            lblPreviewCode.Left = txtPreviewCode.Left;
            txtVisNav.Width = cmbPriority.Right - btnVisNav.Width - txtVisNav.Left;
            btnVisNav.Left = cmbPriority.Right - btnVisNav.Width;
        }
        /// <summary>
        /// haveCat is true only when a report and stream exist and the default-language category
        /// path is non-empty. Header fields stay locked until a category is chosen.
        /// </summary>
        public void UpdateView()
        {
            ResizeControls();
            bool haveCat = false;
            if (er is null)
            {
                haveCat = false;
            }
            else if (er.ss is null)
            {
                haveCat = false;
            }
            else if (Strings.Len(er.ss.LH(Settings.DefaultLanguage).strCatPath) < 1)
            {
                haveCat = false;
            }
            else
            {
                haveCat = true;
            }
            txtPartName.ReadOnly = !(em >= EDIT_MODE.EDIT_REPLACING & haveCat);
            txtVersion.ReadOnly = !(em >= EDIT_MODE.EDIT_REPLACING & haveCat);
            cmbPriority.Enabled = (em >= EDIT_MODE.EDIT_REPLACING & haveCat);
            dtpDate.Enabled = (em >= EDIT_MODE.EDIT_REPLACING & haveCat);
            btnVisNav.Enabled = (em >= EDIT_MODE.EDIT_FULL & haveCat);
            // Category selection depends on the checkbox instead of haveCat, so a first category
            // can be picked while none exists yet.
            btnSelectCat.Enabled = (em >= EDIT_MODE.EDIT_REPLACING & chkSmapInfo.Checked);
            txtPreviewCode.ReadOnly = em < EDIT_MODE.EDIT_FULL;
            // Enabled only with a non-empty code, because btnPreviewCode_Click builds the target
            // file name from that code.
            btnPreviewCode.Enabled = (em >= EDIT_MODE.EDIT_FULL & txtPreviewCode.TextLength > 0);
            frmCat.UpdateView();
            frmVisNavCat.UpdateView();
        }
        #endregion
        #region "--- I Control"
        /// <summary>
        /// Raised on each failure path of Validate before it returns false.
        /// </summary>
        public event WantFocusEventHandler WantFocus;
        public delegate void WantFocusEventHandler();
        /// <summary>
        /// Checks run in this order: required SMAP info, then translation fixing, then the custom
        /// validation event, then the stream's own check, then GUID assignment. Any failure stops
        /// the sequence.
        /// </summary>
        public bool Validate(PART_TYPE pt, LogMan lm)
        {
            bool functionReturnValue = false;
            functionReturnValue = true;
            
            // validate smap info
            if ((er.pt & PART_TYPE.VAL_SMAP) == PART_TYPE.VAL_SMAP | chkSmapInfo.Checked && er.ss is null)
            {
                if (WantFocus is object)
                    WantFocus();
                lm.Log(LRS.Instance["AlleVia.SMAP.PartEditor", "peNoSMAPInfo", "#<peNoSMAPInfo>"], MsgBoxStyle.Exclamation, LogMan.LOG_MODE.ALL);
                return false;
            }

            if (er.ss is object)
            {
                er.SaveChars();
                // The log language filter is set to the stream's language before FixTranslations
                // reports through the same log manager.
                PartEditorApp.lm.FilterLang = er.ss.nLangID;
                Editors.FixTranslations(er.ss.si, er.ss.nLangID, Settings.DefaultLanguage, PartEditorApp.lm);

                var e = new ValidatingEventArgs(PART_TYPE.SMAP, er.ss.si);
                // A true result from OnValidating counts as failure and is recorded on the report.
                if (er.OnValidating(e))
                {
                    er.bCustomValidationFailed = true;
                    if (WantFocus is object)
                        WantFocus();
                    return false;
                }

                if (!er.ss.Check())
                {
                    if (WantFocus is object)
                        WantFocus();
                    return false;
                }

                if (em >= EDIT_MODE.EDIT_REPLACING)
                {
                    try
                    {
                        // GUID assignment logs to an EmptyLogMan, and only an exception it throws
                        // reaches the caller's log.
                        DataGuide.lm = new EmptyLogMan();
                        DataGuide.dg.AssignGUIDs(er.ss.si, DataGuide.lm, false, true, true);
                    }
                    catch (Exception ex)
                    {
                        if (WantFocus is object)
                            WantFocus();
                        lm.Log(ex, LogMan.LOG_MODE.ALL);
                        return false;
                    }
                }
            }
            return functionReturnValue;
        }
        /// <summary>
        /// Only the child forms save here; header fields were already written into er.ss by the
        /// change handlers.
        /// </summary>
        public void SaveData()
        {
            frmCat.SaveData();
            frmVisNavCat.SaveData();
        }
        public void ShowInfo()
        {
            // Nothing to do here.
        }
        /// <summary>
        /// Always false, matching the empty ShowInfo.
        /// </summary>
        public bool CanShowInfo()
        {
            return false;
        }
        #endregion
        #region "--- Category"
        /// <summary>
        /// Moving focus first fires Leave on the previously focused control, for example
        /// txtVersion, so a pending version edit is processed before the dialog opens. The report
        /// refreshes only when the dialog reports a selection.
        /// </summary>
        public void SelectCat()
        {
            try
            {
                txtCategory.Focus();
                if (frmCat.SelectCat()) er.UpdateView();
            }
            catch (Exception e)
            {
                PartEditorApp.lm.Log(e, LogMan.LOG_MODE.ALL);
            }
        }
        /// <summary>
        /// Same flow as SelectCat, for the visual navigation category.
        /// </summary>
        public void SelectVisNav()
        {
            try
            {
                txtVisNav.Focus();
                if (frmVisNavCat.SelectCat()) er.UpdateView();
            }
            catch (Exception e)
            {
                PartEditorApp.lm.Log(e, LogMan.LOG_MODE.ALL);
            }
        }
        /// <summary>
        /// Reached from Leave and from Enter in txtVersion. When Enter is followed by Leave, the
        /// second call finds the version already equal, or restored, and returns early.
        /// </summary>
        protected void OnVersionChange()
        {
            if (txtVersion.ReadOnly || er is null || er.ss is null)
                return;
            SmapVersion ver = null;
            try
            {
                // Unparsable text is logged and the stored version is put back into the box.
                ver = new SmapVersion(txtVersion.Text);
            }
            catch (Exception e)
            {
                PartEditorApp.lm.Log(e, LogMan.LOG_MODE.ALL);
                txtVersion.Text = er.ss.SH.strPartVersion;
                return;
            }

            try
            {
                // The first version is stored and the mode is set to EDIT_ALL. This path returns
                // before LoadData and er.UpdateView.
                if (er.ss.SH.PartVersion is null)
                {
                    er.ss.SH.PartVersion = ver;
                    er.SetMode(EDIT_MODE.EDIT_ALL, er.pt);
                    return;
                }
                else if (ver.Equals(er.ss.SH.PartVersion))
                {
                    return;
                }

                // Below EDIT_ALL, changing an existing non-empty version needs confirmation;
                // declining restores the old text.
                if (em < EDIT_MODE.EDIT_ALL)
                {
                    if (er.ss.SH.strPartVersion.Length > 0 && Interaction.MsgBox(LRS.Instance["AlleVia.SMAP.PartEditor", "peConfirmVersionChange", "#<peConfirmVersionChange>"],
                         MsgBoxStyle.Question | MsgBoxStyle.YesNo, LogMan.strApp) != MsgBoxResult.Yes)
                    {
                        txtVersion.Text = er.ss.SH.strPartVersion;
                        return;
                    }
                }

                string catpath = FileServer.TrimSlash(er.ss.LH(Settings.DefaultLanguage).strCatPath);
                // A negative ID means no category exists for this branch path and version number,
                // so the part stays fully editable.
                int catID = DBCat.GetCatID_bybranchver(catpath, ver.ToInteger());
                if (catID < 0)
                {
                    // Das Teil is noch nicht vorhanden
                    er.SetMode(EDIT_MODE.EDIT_ALL, er.pt);
                }
                else if (Interaction.MsgBox(LRS.Instance["AlleVia.SMAP.PartEditor", "peVersionAlreadyInDB", "#<peVersionAlreadyInDB>"] + "\r\n\r\n" + ver.ToString(),
                    MsgBoxStyle.Exclamation | MsgBoxStyle.YesNo, LogMan.strApp) != MsgBoxResult.Yes)
                {
                    txtVersion.Text = er.ss.SH.strPartVersion;
                    return;
                }
                else
                {
                    // Accepting adopts the stored category: its characteristics, category path,
                    // navigation, norm and catalog overwrite the stream's values.
                    er.LoadCharsFromDB(catID);
                    // Kategorie an alle Teilesprachen uebertragen:
                    SingleStream ss = er.ss;
                    // A failure on one language's header is swallowed so the rest still get the
                    // path, and missing file names are filled from the report's file path.
                    foreach (Language lang in (ArrayList)Settings.SupportedLanguages)
                    {
                        try
                        {
                            ss.LH(lang).strCatPath = catpath;
                            ss.LH(lang).strCatSpec = "";
                        }
                        catch (Exception)
                        {
                        }
                        if (Strings.Len(ss.LD(lang).strPartFileName) < 1)
                            ss.LD(lang).strPartFileName = FileServer.GetFileName(er.strFilePath);
                    }
                    var c = (Category)er.cats[catID];
                    // A navigation value of "#" is stored as an empty code.
                    if (c.Navigation == "#")
                        ss.SH.strVisNavCat = "";
                    else
                        ss.SH.strVisNavCat = c.Navigation;
                    ss.SH.nNormID = (NORM_ID)(int)c.Norma;
                    ss.SH.nCatalogID = (CATALOG_ID)c.Catalog;
                    er.SetMode(EDIT_MODE.EDIT_SMAP_NOCHAR, er.pt);
                }
                er.ss.SH.PartVersion = ver;
                LoadData();
                er.UpdateView();
            }
            catch (Exception ex)
            {
                PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
            }
        }
        #endregion

        private void btnSelectCat_Click(System.Object sender, System.EventArgs e)
        {
            SelectCat();
        }

        private void btnVisNav_Click(System.Object sender, System.EventArgs e)
        {
            SelectVisNav();
        }

        /// <summary>
        /// Writes to the current language's data. The guard skips read-only and stream-less states.
        /// </summary>
        private void txtPartName_TextChanged(System.Object sender, System.EventArgs e)
        {
            if (txtPartName.ReadOnly || er is null || er.ss is null) return;
            try
            {
                er.ss.LD().strPartName = txtPartName.Text;
            }
            catch (Exception ex)
            {
                PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
            }
        }

        /// <summary>
        /// Index to priority, so index 4 stores priority 5. Disabled states, such as those during
        /// LoadData, are not written back.
        /// </summary>
        private void cmbPriority_SelectedIndexChanged(System.Object sender, System.EventArgs e)
        {
            if (!cmbPriority.Enabled || er is null || er.ss is null) return;
            try
            {
                er.ss.SD.nPriority = cmbPriority.SelectedIndex + 1;
            }
            catch (Exception ex)
            {
                PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
            }
        }
        private void txtVersion_Leave(System.Object sender, System.EventArgs e)
        {
            OnVersionChange();
        }

        /// <summary>
        /// Same guard as the priority handler, so dates set while the picker is disabled are not
        /// stored.
        /// </summary>
        private void dtpDate_ValueChanged(System.Object sender, System.EventArgs e)
        {
            if (!dtpDate.Enabled || er is null || er.ss is null) return;
            try
            {
                er.ss.SH.dtPartDate = dtpDate.Value;
            }
            catch (Exception ex)
            {
                PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
            }
        }
        
        /// <summary>
        /// Double-clicking the read-only box fills an empty file name from the report's file path.
        /// A non-empty name is left as it is, but LoadData still runs.
        /// </summary>
        private void txtFileName_DoubleClick(System.Object sender, System.EventArgs e)
        {
            if (er.ss is null | em < EDIT_MODE.EDIT_REPLACING)
                return;
            try
            {
                if (Strings.Len(txtFileName.Text) < 1)
                    er.ss.LD().strPartFileName = FileServer.GetFileName(er.strFilePath);
                LoadData();
            }
            catch (Exception ex)
            {
                PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
            }
        }


        /// <summary>
        /// Enter applies the version immediately instead of waiting for focus to leave.
        /// </summary>
        private void txtVersion_KeyPress(System.Object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (Convert.ToString(e.KeyChar) == Constants.vbCr)
                OnVersionChange();
        }

        /// <summary>
        /// Runs once on load so each browse button takes the height of its box.
        /// </summary>
        private void ctrEditStreamHeader_Load(System.Object sender, System.EventArgs e)
        {
            btnSelectCat.Height = txtCategory.Height;
            btnVisNav.Height = txtVisNav.Height;
            btnPreviewCode.Height = txtPreviewCode.Height;
        }

        private void StreamHeaderEdit_Resize(object sender, System.EventArgs e)
        {
            ResizeControls();
        }

        /// <summary>
        /// Raised around programmatic changes to chkSmapInfo so its CheckedChanged handler returns
        /// at once.
        /// </summary>
        protected bool bCodeChange;
        /// <summary>
        /// Ticking opens category selection. Unticking with a stream asks first; No re-ticks the
        /// box under bCodeChange, and Yes drops the stream, reloads SMAP data in the UI language
        /// and refreshes the fields.
        /// </summary>
        private void chkSmapInfo_CheckedChanged(object sender, System.EventArgs e)
        {
            if (bCodeChange | er is null)
                return;
            if (chkSmapInfo.Checked)
            {
                SelectCat();
            }
            else if (er.ss is object)
            {
                if (MsgBox.Create().Show(LRS.Instance["AlleVia.SMAP.PartEditor", "peConfirmRemoveSmapInfo", "#<peConfirmRemoveSmapInfo>"],
                    MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, LogMan.strApp) != DialogResult.Yes)
                {
                    bCodeChange = true;
                    chkSmapInfo.Checked = true;
                    bCodeChange = false;
                    return;
                }
                er.ss = null;
                er.LoadSmap(LocalLRS.Lang);
                LoadData();
            }
            er.UpdateView();
        }

        /// <summary>
        /// Copies the chosen file into the Previews2 folder under the standard folder, named from
        /// the preview code; code P100 gives P100_1.dxf. An existing file is replaced only after
        /// confirmation, and errors are logged.
        /// </summary>
        private void btnPreviewCode_Click(object sender, System.EventArgs e)
        {
            try
            {
                FileServer.BrowseDialog bd = new FileServer.BrowseDialog();
                bd.Title = LRS.Instance["AlleVia.SMAP.PartEditor", "peSelectPreview", "#<peSelectPreview>"];
                bd.Filter = LRS.Instance["AlleVia.SMAP.PartEditor", "peDrawings", "#<peDrawings>"];
                if (bd.ShowDialog(FileServer.BROWSE_STYLE.OPEN, base.FindForm()) == DialogResult.OK)
                {
                    string dest = FileServer.BuildPath(Settings.StandardFolder, "Previews2");
                    dest = FileServer.BuildPath(dest, txtPreviewCode.Text + "_1.dxf");
                    if (FileServer.FileExists(dest) && MsgBox.Create().Show(LRS.Instance["AlleVia.SMAP.PartEditor", "pePreviewOverwrite", "#<pePreviewOverwrite>"], MessageBoxButtons.YesNo, MessageBoxIcon.Question, LogMan.strApp) != DialogResult.Yes)
                        return;
                    FileServer.Copy(bd.FileName, dest, true);
                }
            }
            catch (Exception ex)
            {
                PartEditorApp.lm.Log(ex, LogMan.LOG_MODE.ALL);
            }
        }
    }
}
