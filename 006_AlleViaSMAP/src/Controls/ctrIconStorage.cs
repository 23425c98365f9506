/*
 * Holds two designer image lists loaded from resources, one for document types and one for
 * statuses, and hands out their images by lookup. The constructor copies every extension image
 * into an array once. GetDocTypeIcon maps a file extension to an index in that array through a
 * fixed switch. GetStatusIcon instead reads the status list directly, using the numeric value of
 * the status enum as the index, and the two labels only describe the lists.
 */
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using System;
using System.Drawing;
using System.Windows.Forms;
using static Microsoft.VisualBasic.Strings;

namespace AlleVia.SMAP.Controls
{
    public class ctrIconStorage : System.Windows.Forms.UserControl
    {

        // UserControl overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Its image order is what GetDocTypeIcon's hard-coded indexes refer to, so reordering or
        /// removing images here changes which icon each extension gets.
        /// </summary>
        internal System.Windows.Forms.ImageList imlExtensionIcons;
        internal LabelC lblExtensionIcons;
        /// <summary>
        /// Indexed by the numeric value of ADVANCED_STATUS; the designer gives it keys for eight
        /// positions, 0 through 7.
        /// </summary>
        internal System.Windows.Forms.ImageList imlStatusIcons;
        internal LabelC lblStatusIcons;
        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(ctrIconStorage));
            imlExtensionIcons = new System.Windows.Forms.ImageList(components);
            lblExtensionIcons = new LabelC();
            imlStatusIcons = new System.Windows.Forms.ImageList(components);
            lblStatusIcons = new LabelC();
            SuspendLayout();
            // 
            // imlExtensionIcons
            // 
            imlExtensionIcons.ImageStream = (System.Windows.Forms.ImageListStreamer)resources.GetObject("imlExtensionIcons.ImageStream");
            imlExtensionIcons.TransparentColor = System.Drawing.Color.Transparent;
            imlExtensionIcons.Images.SetKeyName(0, "");
            imlExtensionIcons.Images.SetKeyName(1, "DFT.ico");
            imlExtensionIcons.Images.SetKeyName(2, "ASM.ico");
            imlExtensionIcons.Images.SetKeyName(3, "PAR.ico");
            imlExtensionIcons.Images.SetKeyName(4, "PSM.ico");
            imlExtensionIcons.Images.SetKeyName(5, "PWD.ico");
            imlExtensionIcons.Images.SetKeyName(6, "");
            imlExtensionIcons.Images.SetKeyName(7, "");
            imlExtensionIcons.Images.SetKeyName(8, "");
            imlExtensionIcons.Images.SetKeyName(9, "");
            imlExtensionIcons.Images.SetKeyName(10, "");
            imlExtensionIcons.Images.SetKeyName(11, "");
            imlExtensionIcons.Images.SetKeyName(12, "");
            imlExtensionIcons.Images.SetKeyName(13, "");
            imlExtensionIcons.Images.SetKeyName(14, "");
            imlExtensionIcons.Images.SetKeyName(15, "");
            imlExtensionIcons.Images.SetKeyName(16, "");
            imlExtensionIcons.Images.SetKeyName(17, "");
            imlExtensionIcons.Images.SetKeyName(18, "");
            imlExtensionIcons.Images.SetKeyName(19, "SLDDRW.ico");
            imlExtensionIcons.Images.SetKeyName(20, "SLDASM.ico");
            imlExtensionIcons.Images.SetKeyName(21, "SLDPRT.ico");
            // 
            // lblExtensionIcons
            // 
            lblExtensionIcons.BackColor = System.Drawing.Color.Transparent;
            lblExtensionIcons.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            lblExtensionIcons.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)238));
            lblExtensionIcons.Location = new System.Drawing.Point(12, 12);
            lblExtensionIcons.Name = "lblExtensionIcons";
            lblExtensionIcons.Size = new System.Drawing.Size(254, 16);
            lblExtensionIcons.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            lblExtensionIcons.TabIndex = 0;
            lblExtensionIcons.Text = "Contains icons of all supported types of documents.";
            lblExtensionIcons.TextAlignment = System.Drawing.StringAlignment.Center;
            // 
            // imlStatusIcons
            // 
            imlStatusIcons.ImageStream = (System.Windows.Forms.ImageListStreamer)resources.GetObject("imlStatusIcons.ImageStream");
            imlStatusIcons.TransparentColor = System.Drawing.Color.Transparent;
            imlStatusIcons.Images.SetKeyName(0, "");
            imlStatusIcons.Images.SetKeyName(1, "");
            imlStatusIcons.Images.SetKeyName(2, "");
            imlStatusIcons.Images.SetKeyName(3, "");
            imlStatusIcons.Images.SetKeyName(4, "");
            imlStatusIcons.Images.SetKeyName(5, "");
            imlStatusIcons.Images.SetKeyName(6, "");
            imlStatusIcons.Images.SetKeyName(7, "");
            // 
            // lblStatusIcons
            // 
            lblStatusIcons.BackColor = System.Drawing.Color.Transparent;
            lblStatusIcons.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            lblStatusIcons.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)238));
            lblStatusIcons.Location = new System.Drawing.Point(12, 48);
            lblStatusIcons.Name = "lblStatusIcons";
            lblStatusIcons.Size = new System.Drawing.Size(177, 16);
            lblStatusIcons.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            lblStatusIcons.TabIndex = 1;
            lblStatusIcons.Text = "Contains icons of all SMAP statuses.";
            lblStatusIcons.TextAlignment = System.Drawing.StringAlignment.Center;
            // 
            // ctrIconStorage
            // 
            Controls.Add(lblStatusIcons);
            Controls.Add(lblExtensionIcons);
            Name = "ctrIconStorage";
            Size = new System.Drawing.Size(188, 152);
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// Sized to the image count and filled once by the constructor, so its indexes match
        /// imlExtensionIcons one to one.
        /// </summary>
        protected Image[] aExtensionIcons;
        /// <summary>
        /// InitializeComponent must run first, because the image list and its count exist only
        /// after it.
        /// </summary>
        public ctrIconStorage()
        {
            InitializeComponent();
            aExtensionIcons = (Image[])Array.CreateInstance(typeof(Image), imlExtensionIcons.Images.Count);
            for (int i = 0, loopTo = imlExtensionIcons.Images.Count - 1; i <= loopTo; i++)
            {
                aExtensionIcons[i] = imlExtensionIcons.Images[i];
            }
        }

        /// <summary>
        /// The extension is trimmed and upper-cased before matching, and no dot is stripped. So "
        /// dft " and "Dft" both return index 1, while ".dft" and any unlisted extension fall to the
        /// default, index 0. A null argument becomes an empty string through the Visual Basic Trim
        /// and also returns index 0. Several extensions share one image, such as DFT and IDW.
        /// </summary>
        public Image GetDocTypeIcon(string sExtension)
        {
            switch (UCase(Trim(sExtension)))
            {
                case "DFT":
                case "IDW":
                    {
                        return aExtensionIcons[1];
                    }

                // The three types starting with SLD use indexes 19 to 21, the last images in the
                // list, rather than following on from the entries at 1 to 3.
                case "SLDDRW":
                    {
                        return aExtensionIcons[19];
                    }

                case "ASM":
                case "IAM":
                    {
                        return aExtensionIcons[2];
                    }

                case "SLDASM":
                    {
                        return aExtensionIcons[20];
                    }

                case "PAR":
                case "IPT":
                    {
                        return aExtensionIcons[3];
                    }

                case "SLDPRT":
                    {
                        return aExtensionIcons[21];
                    }

                case "PSM":
                    {
                        return aExtensionIcons[4];
                    }

                case "PWD":
                    {
                        return aExtensionIcons[5];
                    }

                case "SMP":
                    {
                        return aExtensionIcons[6];
                    }

                case "DOC":
                case "DOT":
                case "RTF":
                case "WRI":
                case "WPD":
                case "WPS":
                case "DOCX":
                    {
                        return aExtensionIcons[7];
                    }

                case "XLS":
                case "XLT":
                case "XLC":
                case "XLW":
                case "CSV":
                case "WKS":
                case "XLSX":
                case "XLSB":
                case "XLSM":
                    {
                        return aExtensionIcons[8];
                    }

                case "PPT":
                case "PPS":
                case "POT":
                case "PPTX":
                    {
                        return aExtensionIcons[9];
                    }

                case "MDB":
                    {
                        return aExtensionIcons[10];
                    }

                case "PDF":
                    {
                        return aExtensionIcons[11];
                    }

                case "ZIP":
                case "RAR":
                case "TAR":
                case "ACE":
                    {
                        return aExtensionIcons[12];
                    }

                case "BMP":
                case "ICO":
                    {
                        return aExtensionIcons[13];
                    }

                case "JPG":
                case "JPEG":
                    {
                        return aExtensionIcons[14];
                    }

                case "GIF":
                    {
                        return aExtensionIcons[15];
                    }

                case "TIF":
                    {
                        return aExtensionIcons[16];
                    }

                case "HTM":
                case "HTML":
                    {
                        return aExtensionIcons[17];
                    }

                case "TXT":
                    {
                        return aExtensionIcons[18];
                    }

                // Index 0 is the fallback for every extension not matched above, including the
                // empty string.
                default:
                    {
                        return aExtensionIcons[0];
                    }

            }
        }

        /// <summary>
        /// The enum is converted to its integer value and used directly as a list position, so a
        /// status valued 3 returns image 3. A value outside the list's range makes the
        /// ImageCollection indexer throw.
        /// </summary>
        public Image GetStatusIcon(ADVANCED_STATUS eAdvancedStatus)
        {
            return imlStatusIcons.Images[Convert.ToInt32(eAdvancedStatus)];
        }
    }
}
