/*
 * Shows an always-on-top progress window for a generation run. A caller calls Start to set the
 * title, label and step count, then Advance once per step, then Finish to hide the window. Closing
 * is turned into hiding, so one instance can be reused across runs. Each constructed form replaces
 * the static GenLogMan with one bound to itself.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Controls;
using DevComponents.DotNetBar;

namespace AlleVia.SMAP.Document
{
    public class GenProgressForm : FormC
    {

        /// <summary>
        /// Static and shared, so it always refers to the most recently constructed form.
        /// </summary>
        public static GenLogMan glm;

        private System.ComponentModel.IContainer components;
        internal AbsolutePanelC pnlMain;
        internal ProgressBarC prb;
        internal LabelC lblPartName;
        internal System.Windows.Forms.PictureBox pcbIcon;
        internal RibbonMainC RibbonMainC1;
        private ToolStripMenuItemC btnHelp;
        internal System.Windows.Forms.ToolTip ttp;


        public GenProgressForm()
        {
            Closing += new System.ComponentModel.CancelEventHandler(frmGenProgress_Closing);
            Load += new EventHandler(frmGenProgress_Load);

            InitializeComponent();
            lblPartName.SizeChanged += new EventHandler(lblPartName_SizeChanged);
            glm = new GenLogMan(this);
        }

        /// <summary>
        /// With the default nMaximum of 8, eight Advance calls fill the bar; the value restarts at
        /// 0 and earlier tooltips are cleared.
        /// </summary>
        public void Start(string strPartName = "", int nMaximum = 8, bool bVisible = true)
        {
            Text = Base.LocalLRS.GetStr("strGenerating");
            lblPartName.Text = strPartName;
            prb.Maximum = nMaximum;
            prb.Value = 0;

            ttp.RemoveAll();
            Visible = bVisible;
            Refresh();
        }

        public string strPartName
        {
            set
            {
                lblPartName.Text = value;
            }
        }

        public string strToolTip
        {
            set
            {
                ttp.SetToolTip(this, value);
            }
        }

        public void Advance(string strAction = "")
        {
            try
            {

                // Any exception from the increment is swallowed, so Advance does not throw from
                // here.
                prb.Value += 1;
            }
            catch (System.Exception)
            {
            }

            Refresh();
            // Lets the window repaint and handle messages while the caller keeps the UI thread
            // busy.
            System.Windows.Forms.Application.DoEvents();
        }

        public void Finish()
        {
            Visible = false;
            System.Windows.Forms.Application.DoEvents();
        }
        private void frmGenProgress_Load(object sender, EventArgs e)
        {
            CenterToScreen();
        }

        private void frmGenProgress_Closing(object sender, CancelEventArgs e)
        {
            // Cancelling keeps the form and its controls alive for the next Start.
            e.Cancel = true;
            Hide();
        }
        private void lblPartName_SizeChanged(object sender, EventArgs e)
        {
            // Restores the design height of 112 scaled by the screen ratio (1.25 gives 140), then
            // recentres the icon and bar vertically in the panel.
            Height = (int)(112 * Base.Utils.GetScreenRatioY2());
            pcbIcon.Top = (pnlMain.Height - pcbIcon.Height) / 2;
            prb.Top = (pnlMain.Height - prb.Height) / 2;
            CenterToScreen();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GenProgressForm));
            pnlMain = new AbsolutePanelC();
            prb = new ProgressBarC();
            lblPartName = new LabelC();
            pcbIcon = new System.Windows.Forms.PictureBox();
            RibbonMainC1 = new RibbonMainC();
            btnHelp = new ToolStripMenuItemC();
            ttp = new System.Windows.Forms.ToolTip(components);
            pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)pcbIcon).BeginInit();
            SuspendLayout();
            // 
            // pnlMain
            // 
            pnlMain.CanvasColor = SystemColors.Control;
            pnlMain.ColorSchemeStyle = (eDotNetBarStyle)9;
            pnlMain.Controls.Add(prb);
            pnlMain.Controls.Add(lblPartName);
            pnlMain.Controls.Add(pcbIcon);
            pnlMain.DisabledBackColor = Color.Empty;
            pnlMain.Dock = DockStyle.Fill;
            pnlMain.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            pnlMain.Location = new Point(5, 29);
            pnlMain.Name = "pnlMain";
            pnlMain.Size = new Size(484, 78);
            pnlMain.Style.Alignment = StringAlignment.Center;
            pnlMain.Style.BackColor1.ColorSchemePart = eColorSchemePart.PanelBackground;
            pnlMain.Style.Border = eBorderType.SingleLine;
            pnlMain.Style.BorderColor.ColorSchemePart = eColorSchemePart.PanelBorder;
            pnlMain.Style.ForeColor.ColorSchemePart = eColorSchemePart.PanelText;
            pnlMain.Style.GradientAngle = 90;
            pnlMain.TabIndex = 7;
            pnlMain.Text = "AbsolutePanelC1";
            // 
            // prb
            // 
            prb.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            prb.BackgroundStyle.CornerType = eCornerType.Square;
            prb.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            prb.Location = new Point(48, 33);
            prb.Maximum = 10;
            prb.Name = "prb";
            prb.Size = new Size(433, 18);
            prb.TabIndex = 2;
            // 
            // lblPartName
            // 
            lblPartName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            lblPartName.BackColor = Color.Transparent;
            lblPartName.BackgroundStyle.CornerType = eCornerType.Square;
            lblPartName.Font = new Font("Tahoma", 9f, FontStyle.Bold, GraphicsUnit.Point, 238);
            lblPartName.Location = new Point(48, 11);
            lblPartName.Name = "lblPartName";
            lblPartName.Size = new Size(87, 17);
            lblPartName.Style = (eDotNetBarStyle)9;
            lblPartName.TabIndex = 0;
            lblPartName.Text = "Please, wait...";
            lblPartName.TextAlignment = StringAlignment.Center;
            // 
            // pcbIcon
            // 
            pcbIcon.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            pcbIcon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            pcbIcon.Image = (Image)resources.GetObject("pcbIcon.Image");
            pcbIcon.Location = new Point(10, 26);
            pcbIcon.Name = "pcbIcon";
            pcbIcon.Size = new Size(32, 32);
            pcbIcon.SizeMode = PictureBoxSizeMode.CenterImage;
            pcbIcon.TabIndex = 1;
            pcbIcon.TabStop = false;
            // 
            // RibbonMainC1
            // 
            RibbonMainC1.AutoExpand = false;
            RibbonMainC1.BackColor = Color.FromArgb(255, 255, 255);
            RibbonMainC1.BackgroundStyle.CornerType = eCornerType.Square;
            RibbonMainC1.CanCustomize = false;
            RibbonMainC1.CaptionHeight = 26;
            RibbonMainC1.CaptionVisible = true;
            RibbonMainC1.Dock = DockStyle.Top;
            RibbonMainC1.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            RibbonMainC1.ForeColor = Color.Black;
            RibbonMainC1.KeyTipsFont = new Font("Tahoma", 7f);
            RibbonMainC1.Location = new Point(5, 1);
            RibbonMainC1.Name = "RibbonMainC1";
            RibbonMainC1.QuickToolbarItems.AddRange(new BaseItem[] { btnHelp });
            RibbonMainC1.Size = new Size(484, 28);
            RibbonMainC1.Style = (eDotNetBarStyle)9;
            RibbonMainC1.SystemText.MaximizeRibbonText = "&Maximize the Ribbon";
            RibbonMainC1.SystemText.MinimizeRibbonText = "Mi&nimize the Ribbon";
            RibbonMainC1.SystemText.QatAddItemText = "&Add to Quick Access Toolbar";
            RibbonMainC1.SystemText.QatCustomizeMenuLabel = "<b>Customize Quick Access Toolbar</b>";
            RibbonMainC1.SystemText.QatCustomizeText = "&Customize Quick Access Toolbar...";
            RibbonMainC1.SystemText.QatDialogAddButton = "&Add >>";
            RibbonMainC1.SystemText.QatDialogCancelButton = "Cancel";
            RibbonMainC1.SystemText.QatDialogCaption = "Customize Quick Access Toolbar";
            RibbonMainC1.SystemText.QatDialogCategoriesLabel = "&Choose commands from:";
            RibbonMainC1.SystemText.QatDialogOkButton = "OK";
            RibbonMainC1.SystemText.QatDialogPlacementCheckbox = "&Place Quick Access Toolbar below the Ribbon";
            RibbonMainC1.SystemText.QatDialogRemoveButton = "&Remove";
            RibbonMainC1.SystemText.QatPlaceAboveRibbonText = "&Place Quick Access Toolbar above the Ribbon";
            RibbonMainC1.SystemText.QatPlaceBelowRibbonText = "&Place Quick Access Toolbar below the Ribbon";
            RibbonMainC1.SystemText.QatRemoveItemText = "&Remove from Quick Access Toolbar";
            RibbonMainC1.TabGroupHeight = 0;
            RibbonMainC1.TabIndex = 11;
            RibbonMainC1.Text = "@ribbonMainC1";
            // 
            // btnHelp
            // 
            btnHelp.AutoExpandOnClick = true;
            btnHelp.ButtonStyle = eButtonStyle.ImageAndText;
            btnHelp.ImageFixedSize = new Size(16, 16);
            btnHelp.ItemAlignment = eItemAlignment.Far;
            btnHelp.Name = "btnHelp";
            btnHelp.Shortcuts.Add(eShortcut.F1);
            btnHelp.Tooltip = "Open the help file";
            btnHelp.ToolTipText = "Open the help file";
            // 
            // ttp
            // 
            ttp.ShowAlways = true;
            // 
            // GenProgressForm
            // 
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new Size(494, 112);
            Controls.Add(pnlMain);
            Controls.Add(RibbonMainC1);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            FormType = (FormC.eFormType)2;
            MaximizeBox = false;
            MinimumSize = new Size(16, 112);
            Name = "GenProgressForm";
            ShowIcon = false;
            ShowInTaskbar = false;
            Text = "Form1";
            TopMost = true;
            pnlMain.ResumeLayout(false);
            pnlMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)pcbIcon).EndInit();
            ResumeLayout(false);
        }
    }
}
