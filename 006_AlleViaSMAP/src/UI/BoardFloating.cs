/*
 * Base for the window-backed boards: it shows report messages in a frmMsgFloating window and
 * provides the visibility, parent and close handling that BoardFixed and BoardControl inherit.
 * ShowMessage appends each message to the rich text box, styles only the appended range and
 * scrolls to it. Visible treats a disposed form as hidden, and when asked to show it again builds
 * a new instance of the same control type. Subclasses assign Form in their own constructors and
 * override the members that cast it to their own type.
 */
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using AlleVia;

namespace AlleVia.SMAP.UI
{
    class BoardFloating : BoardBase
    {
        protected Control xParentControl;

        internal override void Clear()
        {
            ((frmMsgFloating)Form).rtbMessageMainText.Clear();
        }

        /// <summary>
        /// Leaves Form for the derived class's constructor, which creates its own control type.
        /// </summary>
        public BoardFloating() : base()
        {
        }

        public BoardFloating(string WindowText)
        {
            if (Form == null)
            {
                Form = new frmMsgFloating();
            }

            ((frmMsgFloating)Form).Text = WindowText;
            ((frmMsgFloating)Form).evKeyPressed += RaiseEvent_KeyPressed;

            System.Windows.Forms.Application.DoEvents();
            Visible = false;
        }

        internal override void ShowMessage(ReportingMessage Message)
        {
            string MessageText = "";
            FontStyle Style = FontStyle.Regular;
            Color TextColor = new Color();
            GetTextFromMessage(Message, ref MessageText, ref Style, ref TextColor);

            // The length before the insert marks where the new text starts. The insert relies on
            // the caret having been left at the end by the previous call's final Select.
            int TextStart = Strings.Len(((frmMsgFloating)Form).rtbMessageMainText.Text);
            ((frmMsgFloating)Form).rtbMessageMainText.SelectedText = MessageText;
            ((frmMsgFloating)Form).rtbMessageMainText.Select(TextStart, Strings.Len(((frmMsgFloating)Form).rtbMessageMainText.Text) - TextStart);
            ((frmMsgFloating)Form).rtbMessageMainText.SelectionFont = new Font(((frmMsgFloating)Form).rtbMessageMainText.Font, Style);
            ((frmMsgFloating)Form).rtbMessageMainText.SelectionColor = TextColor;
            ((frmMsgFloating)Form).rtbMessageMainText.Select(((frmMsgFloating)Form).rtbMessageMainText.Text.Length, 0);

            System.Windows.Forms.Application.DoEvents();
            Form.Select();
            ((frmMsgFloating)Form).rtbMessageMainText.Focus();
            ((frmMsgFloating)Form).rtbMessageMainText.ScrollToCaret();
            Form.Refresh();
            System.Windows.Forms.Application.DoEvents();
        }

        internal override bool Visible
        {
            get
            {
                // A form the user has closed is disposed, so it is reported as hidden instead of
                // reading Visible from a dead control.
                if (Form.IsDisposed == true)
                {
                    return false;
                }
                else
                {
                    return Form.Visible;
                }
            }
            set
            {
                if (value == true)
                {
                    // A form the user closed is replaced by a fresh, empty one of the same type, so
                    // a fixed board stays fixed. Earlier text and the subscriptions made in the
                    // constructor are not carried over.
                    if (Form.IsDisposed == true)
                    {
                        Form = (Control)System.Activator.CreateInstance(Form.GetType());
                    }

                    Form.Visible = true;
                    Form.Select();
                    Form.Refresh();
                }
                else
                {
                    Form.Visible = false;
                }
                // Pumps messages so that showing or hiding takes effect at once.
                System.Windows.Forms.Application.DoEvents();
            }
        }

        public override Control ParentControl
        {
            get
            {
                // Only a UserControl-based board has a parent here. A top-level form reports null
                // and ignores assignments.
                if (Form is UserControl)
                {
                    return ((UserControl)(Form)).Parent;
                }

                return null;
            }
            set
            {
                if (Form is UserControl)
                {
                    ((UserControl)(Form)).Parent = value;
                }
            }
        }

        internal override Color BgColor
        {
            get
            {
                if (Form != null)
                {
                    return ((frmMsgFloating)Form).rtbMessageMainText.BackColor;
                }
                else
                {
                    return Color.Transparent;
                }
            }
            set
            {
                if (Form != null)
                {
                    ((frmMsgFloating)Form).rtbMessageMainText.BackColor = value;
                }
            }
        }

        public bool AllowClose
        {
            // Passes straight through to the frmMsgFloating window, which holds the flag.
            get { return ((frmMsgFloating)Form).AllowClose; }
            set { ((frmMsgFloating)Form).AllowClose = value; }
        }
    }
}
