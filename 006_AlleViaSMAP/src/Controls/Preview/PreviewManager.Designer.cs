using Microsoft.VisualBasic.CompilerServices;

namespace AlleVia.SMAP.Controls.Preview
{
    [DesignerGenerated]
    public class PreviewManager : BasePreviewManager
    {
        #region "Controls"
        public static bool ForceBMPPreview;

        private System.ComponentModel.IContainer components;
        protected internal DxfPreview phDxf;
        protected internal PdfPreview phPdf;
        protected internal PicturePreview phPicture;
        protected internal SEAssemblyPreview phSeAssembly;
        protected internal SEBitmapPreview phSeBitmap;
        protected internal SEDraftPreview phSeDraft;
        protected internal SEPartPreview phSePart;
        protected internal SwPreview phSwPreview;
        protected internal InvPreview phInvPreview;

        private bool mBMPPreviewEnabled = true;

        #endregion

        #region "Constructor"
        public PreviewManager() : this(0)
        {
        }
        public PreviewManager(int index) : base(index)
        {
            InitializeComponent();
            setSEPreview();
        }
        private void setSEPreview()
        {
            phSePart = new SEPartPreview();
        }

        [System.ComponentModel.DefaultValue(true)]
        public bool BMPPreviewEnabled
        {
            get
            {
                return mBMPPreviewEnabled;
            }
            set
            {
                mBMPPreviewEnabled = ForceBMPPreview | value;
            }
        }

        #endregion

        protected override Base.I_PreviewHost[] GetPreviewHosts()
        {
            if (mBMPPreviewEnabled)
                return new Base.I_PreviewHost[] { this.phDxf, this.phPdf, this.phPicture, this.phSeBitmap };
            else
                return new Base.I_PreviewHost[] { this.phDxf, this.phPdf, this.phPicture, this.phSeAssembly, this.phSeBitmap, this.phSeDraft, this.phSePart, this.phSwPreview, this.phInvPreview };
        }

        #region "Windows Form Designer generated code "
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components is object)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            phDxf = new DxfPreview();
            phPdf = new PdfPreview();
            phPicture = new PicturePreview();
            phSeAssembly = new SEAssemblyPreview();
            phSeBitmap = new SEBitmapPreview();
            phSeDraft = new SEDraftPreview();
            phSwPreview = new SwPreview();
            phInvPreview = new InvPreview();
            SuspendLayout();
            // 
            // PreviewManager
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(96, 96);
            Name = "PreviewManager";
            ResumeLayout(false);
        }

        #endregion

    }
}
