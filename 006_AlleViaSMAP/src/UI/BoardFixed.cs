/*
 * Shows report messages in a frmMsgFixed window, appending each one to its rich text box with the
 * style and color chosen by GetTextFromMessage. It shares BoardFloating's visibility handling, so
 * the window starts hidden and is rebuilt when shown again after being closed. Key presses and the
 * window's Closed event are forwarded through RaiseEvent_KeyPressed and RaiseEvent_FormClosed.
 */
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using AlleVia;
namespace AlleVia.SMAP.UI
{
    class BoardFixed : BoardFloating
    {
        public BoardFixed(string WindowText)
        {
            // The window is created only if the base classes did not already supply one, and every
            // later cast assumes Form is a frmMsgFixed.
            if (Form == null)
            {
                Form = new frmMsgFixed();
            }

            ((frmMsgFixed)Form).evKeyPressed += RaiseEvent_KeyPressed;
            ((frmMsgFixed)Form).Closed += RaiseEvent_FormClosed;

            System.Windows.Forms.Application.DoEvents();
            Visible = false;
        }

        internal override void Clear()
        {
            ((frmMsgFixed)Form).rtbMessageMainText.Clear();
        }

        /// <summary>
        /// Appends the text at the caret, then reselects it to apply style and color. For example,
        /// with 10 characters already present and a 4-character message, the text is 14 long and
        /// the selection starts at index 10 with length 4. The caret is finally put back at the end.
        /// </summary>
        internal override void ShowMessage(ReportingMessage Message)
        {
            string MessageText="";
            FontStyle Style = FontStyle.Regular;
            Color TextColor = new Color();
            GetTextFromMessage(Message, ref MessageText, ref Style, ref TextColor);

            // Unlike BoardControl, the append and styling below run without a catch, so an
            // exception from the rich text box reaches the caller.
            int TextStart = Strings.Len(((frmMsgFixed)Form).rtbMessageMainText.Text);
            ((frmMsgFixed)Form).rtbMessageMainText.SelectedText = MessageText;
            ((frmMsgFixed)Form).rtbMessageMainText.Select(TextStart, Strings.Len(((frmMsgFixed)Form).rtbMessageMainText.Text) - TextStart);
            ((frmMsgFixed)Form).rtbMessageMainText.SelectionFont = new Font(((frmMsgFixed)Form).rtbMessageMainText.Font, Style);
            ((frmMsgFixed)Form).rtbMessageMainText.SelectionColor = TextColor;
            ((frmMsgFixed)Form).rtbMessageMainText.Select(((frmMsgFixed)Form).rtbMessageMainText.Text.Length, 0);

            // Pumping messages before and after focusing and scrolling lets the new text paint
            // even when the caller keeps the UI thread busy.
            System.Windows.Forms.Application.DoEvents();
            Form.Select();
            ((frmMsgFixed)Form).rtbMessageMainText.Focus();
            ((frmMsgFixed)Form).rtbMessageMainText.ScrollToCaret();
            Form.Refresh();
            System.Windows.Forms.Application.DoEvents();
        }

        internal override Color BgColor
        {
            get
            {
                if (Form != null)
                {
                    return ((frmMsgFixed)Form).rtbMessageMainText.BackColor;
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
                    ((frmMsgFixed)Form).rtbMessageMainText.BackColor = value;
                }
            }
        }
    }
}
