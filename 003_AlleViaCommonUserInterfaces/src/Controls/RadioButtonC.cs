/*
 * Radio-style DotNetBar check box with a fixed check style, the shared form font and its own
 * tooltip text. ToolTipC is exposed through IWithToolTip, which the panels in this library read on
 * mouse move to show the owning form's tooltip, and changes of the text raise ToolTipCChanged.
 */
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Controls
{
    /// <summary>
    /// Radio button for forms
    /// </summary>
    [Description("Radio button for forms")]
    [ToolboxItem(true)]
    public class RadioButtonC : CheckBoxX, IWithToolTip, IVisitable
    {
        /// <summary>
        /// Backing field for ToolTipC; once the constructor has run it holds text and is never
        /// null.
        /// </summary>
        private string _tooltip;

        /// <summary>
        /// Constructor
        /// </summary>
        public RadioButtonC()
        {
            BackColor = Color.Transparent;
            AutoSize = true;
            // CheckBoxStyle goes through the overriding property, which always applies
            // RadioButton.
            CheckBoxStyle = eCheckBoxStyle.RadioButton;
            Style = eDotNetBarStyle.OfficeMobile2014;
            if (Font.Name != Defaults.Style_FormFontName)
            {
                base.Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            }
            // Starting with an empty string means the getter never returns null, even before any
            // tooltip is assigned.
            ToolTipC = "";
        }

        #region Properties and Events
        /// <summary>
        /// Tooltip changed event
        /// </summary>
        [Description("Tool tip text has been changed")]
        public event EventHandler ToolTipCChanged;
        /// <summary>
        /// Raises ToolTipCChanged for any subscribers; with none attached nothing happens.
        /// </summary>
        protected virtual void OnToolTipCChanged(EventArgs e)
        {
            if (ToolTipCChanged != null)
            {
                ToolTipCChanged(this, e);
            }
        }
        /// <summary>
        /// Tooltip text
        /// </summary>
        [Category("Appearance")]
        [DefaultValue("")]
        [Description("Tooltip text to show")]
        public string ToolTipC
        {
            get { return _tooltip; }
            set
            {
                // Whether the text changed is worked out before the new value is stored, so the
                // event fires after the field is updated.
                bool evenTT = _tooltip != value;
                _tooltip = value;
                // Null is stored as an empty string, so readers of ToolTipC never get null.
                if (_tooltip == null) _tooltip = "";
                if (evenTT)
                {
                    OnToolTipCChanged(EventArgs.Empty);
                }
            }
        }
        /// <summary>
        /// Use form font
        /// </summary>
        [Browsable(false)]
        public new Font Font
        {
            get { return base.Font; }
            set { base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet, value.GdiVerticalFont); }
        }
        /// <summary>
        /// AutoSize - always visible
        /// </summary>
        [DefaultValue(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override bool AutoSize
        {
            // Re-exposed to the designer with a default of true, matching the constructor, so only
            // a false value is written into designer code.
            get { return base.AutoSize; }
            set { base.AutoSize = value; }
        }
        /// <summary>
        /// Checkbox style
        /// </summary>
        [Browsable(false)]
        public new eCheckBoxStyle CheckBoxStyle
        {
            get { return base.CheckBoxStyle; }
            // Any assigned style is replaced by RadioButton, so the control cannot be turned into
            // a plain check box.
            set { base.CheckBoxStyle = eCheckBoxStyle.RadioButton; }
        }
        #endregion

        #region Visitor pattern
        /// <summary>
        /// Accept the visitor asking for method of this type
        /// </summary>
        /// <param name="Visitor">Visitor requesting action</param>
        public virtual void Accept(IVisitor Visitor)
        {
            Visitor.GetVisitorForType<RadioButtonC>().Visit(this);
        }
        #endregion
    }
}
