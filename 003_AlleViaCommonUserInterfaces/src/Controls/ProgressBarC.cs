/*
 * DotNetBar progress bar pinned to one visual style and the shared form font. Its Value setter
 * always passes through a neighbouring value before settling on the requested one, so the base
 * control sees two changes for every assignment, even when the value is the same as before.
 */
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using System.ComponentModel;

namespace AlleVia.Common.UserInterfaces.Controls
{
    /// <summary>
    /// General progress bar for forms
    /// </summary>
    [Description("General progress bar for forms")]
    [ToolboxItem(true)]
    public class ProgressBarC : ProgressBarX, IVisitable
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public ProgressBarC()
        {
            // Style is set through the overriding property, whose setter applies the same fixed
            // style whatever is assigned.
            Style = eDotNetBarStyle.OfficeMobile2014;
            if (Font.Name != Defaults.Style_FormFontName)
            {
                base.Font = new System.Drawing.Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            }
        }
        #region Properties
        /// <summary>
        /// Use form font
        /// </summary>
        [Browsable(false)]
        public new System.Drawing.Font Font
        {
            get { return base.Font; }
            set { base.Font = new System.Drawing.Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
        }
        /// <summary>
        /// DotNetBar style of the control
        /// </summary>
        [Browsable(false)]
        [Category("Appearance")]
        [Description("Indicates the color scheme style.")]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public new eDotNetBarStyle Style
        {
            get { return base.Style; }
            // Whatever is assigned, the style stays OfficeMobile2014, matching the constructor.
            set { base.Style = eDotNetBarStyle.OfficeMobile2014; }
        }
        /// <summary>
        /// Current value
        /// </summary>
        [Browsable(true)]
        [Category("Behavior")]
        [DefaultValue(0)]
        [Description("Gets or sets the current position of the progress bar.")]
        [DevCoBrowsable(true)]
        public new int Value
        {
            get
            {
                return base.Value;
            }
            set
            {
                // At the maximum, value + 1 lies above Maximum, so Maximum is lifted by one for
                // the detour and then restored; with Maximum 100 and value 100 the sequence is
                // Maximum 101, Value 101, Maximum 100, Value 100.
                if (value == base.Maximum)
                {
                    base.Maximum = value + 1;
                    base.Value = value + 1;
                    base.Maximum = value;
                    base.Value = value;
                }
                else
                {
                    // For a value below Maximum the detour fits the range; 40 goes to 41 and then
                    // back to 40, so Value reads 40 afterwards.
                    base.Value = value + 1;
                    base.Value = value;
                }
            }
        }
        #endregion
        #region Visitor pattern
        /// <summary>
        /// Accept the visitor asking for method of this type
        /// </summary>
        /// <param name="Visitor">Visitor requesting action</param>
        public virtual void Accept(IVisitor Visitor)
        {
            Visitor.GetVisitorForType<ProgressBarC>().Visit(this);
        }
        #endregion
    }
}
