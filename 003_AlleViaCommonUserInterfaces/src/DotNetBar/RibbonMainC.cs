using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.DotNetBar {
    /// <summary>
    /// Represents a ribbon control for the main form with custom default header font and scaling support.
    /// </summary>
    [Description("Ribbon bar for the main application form")]
    [ToolboxItem(true)]
    public class RibbonMainC : RibbonControl {
        private const string Style_FormFontName = "Tahoma";

        /// <summary>
        /// Gets the user interface current scale factor
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public SizeF CurrentScaleFactor = new SizeF(1, 1);

        /// <summary>
        /// Ribbon for the main form. It keeps the Tahoma family and sets its height from
        /// CurrentScaleFactor.
        /// </summary>
        public RibbonMainC() {
            if(this.Font.Name != RibbonMainC.Style_FormFontName)
                base.Font = new Font(RibbonMainC.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            this.RibbonStrip.UseHook = false;
            // Base height is 52 with items and 26 without.
            if(this.Items.Count != 0)
                this.Size = new Size(this.Size.Width, 52);
            else
                this.Size = new Size(this.Size.Width, 26);
            this.Layout += (s, e) => {
                // The caption is hidden only at a vertical factor of exactly 1.
                this.CaptionHeight = this.CurrentScaleFactor.Height == 1 ? 0 : 10;
                if(this.Items.Count != 0)
                    this.Size = new Size(this.Size.Width, (int) Math.Round((double) (52*CurrentScaleFactor.Height)));
                else
                    this.Size = new Size(this.Size.Width, (int) Math.Round((double) (26*CurrentScaleFactor.Height)));
            };
        }

        /// <summary>
        /// Gets or sets the font of the text displayed by the control.Overriden to preserve font family name
        /// </summary>
        [Browsable(false)]
        public new Font Font {
            get { return base.Font; }
            // Keeps size, style, unit and charset from value but always uses Tahoma, whatever
            // family was requested.
            set { base.Font = new Font(RibbonMainC.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
        }

        /// <summary>
        /// Gets or sets whether control is expanded or not. When control is expanded both the tabs and the tab ribbons are visible.
        /// </summary>
        [Browsable(true)]
        [Category("Layout")]
        [DefaultValue(false)]
        [Description("Gets or sets whether control is expanded or not. When control is expanded both the tabs and the tab ribbons are visible.")]
        [DevCoBrowsable(true)]
        public new bool Expanded {
            get { return base.Expanded; }
            set { base.Expanded = value; }
        }

        /// <summary>
        /// Performs the work of scaling the entire Control. This method is called by the public ScaleControl method as well as the OnDpiChangedAfterParent method.
        /// </summary>
        /// <remarks>This method should be be overriden since it affects the rendering of sizeable object and text font</remarks>
        /// <param name="factor">The factor by which the height and width of the control will be scaled.</param>
        /// <param name="specified">A BoundsSpecified value that specifies the bounds of the control to use when defining its scaled size.</param>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified) {
            base.ScaleControl(factor, specified);
            // Each relative factor other than 1 is multiplied in. From 1, a factor of 1.5 gives 1.5,
            // and a later 1.25 gives 1.875. A scale-down is recorded the same way.
            if(factor.Width != 1 || factor.Height != 1)
                CurrentScaleFactor = new SizeF(CurrentScaleFactor.Width * factor.Width, CurrentScaleFactor.Height * factor.Height);
        }
    }
}
