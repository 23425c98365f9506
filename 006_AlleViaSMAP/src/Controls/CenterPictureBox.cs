/*
 * Shows an image inside a scrolling panel and switches between fitting it to the panel and showing
 * it at its own size. Setting Picture or calling LoadPic docks the inner picture box to fill the
 * panel in Zoom mode. A double-click on the image undocks it into AutoSize mode, and Fit then
 * centres it in the panel. Each resize of the control runs Fit again. The pctImage property moves
 * the double-click handler to whichever picture box is assigned.
 */
using System.Diagnostics;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace AlleVia.SMAP.Controls
{

    [DesignerGenerated()]
    public class CenterPictureBox : UserControl
    {

        private IContainer components;

        public CenterPictureBox() : base()
        {
            InitializeComponent();
        }

        public CenterPictureBox(string path) : this()
        {
            LoadPic(path);
        }

        public void Fit()
        {
            // Example: a 230-wide panel and a 601-wide image give 115 - 300 = -185, which is
            // clamped to 0. The oversized image then starts at the left edge and the panel's
            // AutoScroll reaches the rest. Integer division drops the odd half pixel.
            int lft = Convert.ToInt32(pnlPicture.Width / 2 - pctImage.Width / 2);
            pctImage.Left = Convert.ToInt32(lft > 0 ? lft : 0);
            int tp = Convert.ToInt32(pnlPicture.Height / 2 - pctImage.Height / 2);
            pctImage.Top = Convert.ToInt32(tp > 0 ? tp : 0);
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            // Re-centres the actual-size view whenever the control's size changes.
            Fit();
        }

        public Image Picture
        {
            get
            {
                return pctImage.Image;
            }
            set
            {
                pctImage.Image = value;
                zoomPicture();
            }
        }

        public void LoadPic(string strPath)
        {
            pctImage.Image = AlleVia.SMAP.Base.FileServer.ReadBitmap(strPath);
            zoomPicture();
        }

        protected override void OnBackColorChanged(EventArgs e)
        {
            base.OnBackColorChanged(e);
            // Keeps the margins around a zoomed or centred image the same colour as the control.
            pctImage.BackColor = BackColor;
        }

        private void pctImage_DoubleClick(object sender, EventArgs e)
        {
            // Zoom mode switches to actual size. Any other mode, including the designer's initial
            // AutoSize, switches back to zoom.
            if (pctImage.SizeMode == PictureBoxSizeMode.Zoom)
            {
                // Undocking lets the AutoSize box take the image's own size so that Fit can place
                // it.
                pctImage.Dock = DockStyle.None;
                pctImage.SizeMode = PictureBoxSizeMode.AutoSize;
                Fit();
            }
            else
            {
                zoomPicture();
            }
        }
        private void zoomPicture()
        {
            // Fill docking makes Zoom scale the image to the whole panel, keeping its aspect
            // ratio.
            pctImage.Dock = DockStyle.Fill;
            pctImage.SizeMode = PictureBoxSizeMode.Zoom;
        }

        //UserControl overrides dispose to clean up the component list.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.pctImage = new System.Windows.Forms.PictureBox();
            this.pnlPicture = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
            ((System.ComponentModel.ISupportInitialize)(this.pctImage)).BeginInit();
            this.pnlPicture.SuspendLayout();
            this.SuspendLayout();
            // 
            // pctImage
            // 
            this.pctImage.Location = new System.Drawing.Point(16, 24);
            this.pctImage.Name = "pctImage";
            this.pctImage.Size = new System.Drawing.Size(601, 480);
            this.pctImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pctImage.TabIndex = 4;
            this.pctImage.TabStop = false;
            // 
            // pnlPicture
            // 
            this.pnlPicture.AutoScroll = true;
            this.pnlPicture.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.pnlPicture.Controls.Add(this.pctImage);
            this.pnlPicture.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlPicture.Location = new System.Drawing.Point(0, 0);
            this.pnlPicture.Name = "pnlPicture";
            this.pnlPicture.Size = new System.Drawing.Size(230, 199);
            this.pnlPicture.TabIndex = 5;
            // 
            // CenterPictureBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.pnlPicture);
            this.Name = "CenterPictureBox";
            this.Size = new System.Drawing.Size(230, 199);
            ((System.ComponentModel.ISupportInitialize)(this.pctImage)).EndInit();
            this.pnlPicture.ResumeLayout(false);
            this.pnlPicture.PerformLayout();
            this.ResumeLayout(false);

        }
        private System.Windows.Forms.PictureBox withEventsField_pctImage;
        internal System.Windows.Forms.PictureBox pctImage
        {
            get { return withEventsField_pctImage; }
            set
            {
                // Unhooks the handler from the previous box so a replaced control no longer calls
                // it and no box gets it twice.
                if (withEventsField_pctImage != null)
                {
                    withEventsField_pctImage.DoubleClick -= pctImage_DoubleClick;
                }
                withEventsField_pctImage = value;
                if (withEventsField_pctImage != null)
                {
                    withEventsField_pctImage.DoubleClick += pctImage_DoubleClick;
                }
            }
        }

        internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC pnlPicture;
    }

}
