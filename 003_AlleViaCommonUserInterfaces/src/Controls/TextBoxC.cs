/*
 * A TextBoxX with the form font family, the "TextBoxBorder" border class, and tooltip text that
 * TablePanelC reads through IWithToolTip. Setting ToolTipC raises ToolTipCChanged when the new
 * value differs from the stored one. A null value is stored as an empty string.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using DevComponents.DotNetBar.Controls;

namespace AlleVia.Common.UserInterfaces.Controls
{

    /// <summary>Textbox control</summary>
    [ToolboxItem(true)]
    [Description("General textbox for forms")]
    public class TextBoxC : TextBoxX, IVisitable, IWithToolTip
    {
        /// <summary>TextBoxC constructor</summary>
        public TextBoxC()
            : base()
        {
            // The font is replaced only when its family differs; size, style, unit and character
            // set are kept.
            if (Font.Name != Defaults.Style_FormFontName)
                Font = new Font(Defaults.Style_FormFontName, Font.Size, Font.Style,
                    Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont);
            // _tooltip starts as null, so this assignment counts as a change (null differs from
            // "") and raises ToolTipCChanged before any handler can be attached.
            ToolTipC = "";
            Border.Class = "TextBoxBorder";
        }

        /// <summary>
        /// Tool tip text has been changed
        /// </summary>
        [Description("Tool tip text has been changed")]
        public event EventHandler ToolTipCChanged;

        /// <summary>Invoke the event when tool tip text has been changed</summary>
        /// <param name="e">Event arguments</param>
        protected virtual void OnToolTipCChanged(EventArgs e)
        {
            // With no subscribers the event is null, and raising it is skipped.
            if (ToolTipCChanged != null)
                ToolTipCChanged(this, e);
        }

        string _tooltip;
        /// <summary>Tooltip text</summary>
        [Category("Appearance")]
        [DefaultValue("")]
        [Description("Tooltip text to show")]
        public string ToolTipC
        {
            get {return _tooltip;}
            set
            {
                // The comparison uses the raw value before null is normalized. Assigning null
                // while "" is stored therefore raises the event, even though the stored text stays
                // "".
                bool textchanged = (this._tooltip !=  value);
                this._tooltip = value;
                if (this._tooltip == null)
                    this._tooltip = "";
                if (textchanged)
                    OnToolTipCChanged(EventArgs.Empty);
            }
        }

        /// <summary>
        /// Attribute override
        /// </summary>
        [Browsable(false)]
        public new Font Font
        {
            get { return base.Font; }
            set
            {
                base.Font = new Font(Defaults.Style_FormFontName, value.Size, value.Style, value.Unit, value.GdiCharSet,
                    value.GdiVerticalFont);
            }
        }

        /// <summary>
        /// Accept the visitor
        /// </summary>
        /// <param name="Visitor">Visitor pattern</param>
        public virtual void Accept(IVisitor Visitor)
        {
            // Only the text box itself is visited.
            Visitor.GetVisitorForType<TextBoxC>().Visit(this);
        }
    }
}
