namespace AlleVia.SMAP.BulkPartAdder.Inventor
{
    using System.ComponentModel;

    using System.Diagnostics;
    using System.Windows.Forms;
    using Microsoft.VisualBasic.CompilerServices;

    using AlleVia.Common.UserInterfaces.Controls;
using DevComponents.DotNetBar;

    [DesignerGenerated()]
    internal class IPartOptions : ControlC
    {
        private System.ComponentModel.IContainer components;

        public IPartOptions()
        {
            InitializeComponent();
        }

        //Control overrides dispose to clean up the component list.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96.0f);
        }
    }
}
