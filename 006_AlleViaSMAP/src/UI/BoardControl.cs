/*
 * Shows report messages in a rich text box inside a container the caller supplies, rather than in
 * a separate window. It reuses the floating board's visibility and parent handling and overrides
 * text output, clearing and background color for a ctrlMsgControl. Each message is appended,
 * styled as GetTextFromMessage decides and scrolled into view. Windows messages are pumped so the
 * text appears even while the UI thread is busy.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.VisualBasic;

using AlleVia;

namespace AlleVia.SMAP.UI
{
    class BoardControl : BoardFloating
    {
        internal override void Clear()
        {
            ((ctrlMsgControl)Form).rtbMessageMainText.Clear();
        }

        public BoardControl(Control Parent) : base()
        {
            // The control is created only if the base classes did not already supply one, and
            // every later cast assumes Form is a ctrlMsgControl.
            if (Form == null)
            {
                Form = new ctrlMsgControl();
            }

            Form.Parent = Parent;
            ((ctrlMsgControl)Form).KeyPress += RaiseEvent_KeyPressed;

            System.Windows.Forms.Application.DoEvents();
            // This goes through BoardFloating.Visible, so the control starts hidden until a caller
            // shows it.
            Visible = false;
            Form.Dock = DockStyle.Fill;
        }

        internal override void ShowMessage(ReportingMessage Message)
        {
            string MessageText = "";
            FontStyle Style = FontStyle.Regular;
            Color TextColor = new Color();
            GetTextFromMessage(Message, ref MessageText, ref Style, ref TextColor);

            int TextStart = Strings.Len(((ctrlMsgControl)Form).rtbMessageMainText.Text);
            ((ctrlMsgControl)Form).rtbMessageMainText.SelectedText = MessageText;
            // Unlike the fixed and floating boards, a failure while styling is swallowed here. The
            // text has already been appended and simply keeps the box's default look.
            try {
                ((ctrlMsgControl)Form).rtbMessageMainText.Select(TextStart, Strings.Len(((ctrlMsgControl)Form).rtbMessageMainText.Text) - TextStart);
                ((ctrlMsgControl)Form).rtbMessageMainText.SelectionFont = new Font(((ctrlMsgControl)Form).rtbMessageMainText.Font, Style);
                ((ctrlMsgControl)Form).rtbMessageMainText.SelectionColor = TextColor;
                ((ctrlMsgControl)Form).rtbMessageMainText.Select(((ctrlMsgControl)Form).rtbMessageMainText.Text.Length, 0);
            }
            catch(Exception){ }
            System.Windows.Forms.Application.DoEvents();
            Form.Select();
            ((ctrlMsgControl)Form).rtbMessageMainText.Focus();
            ((ctrlMsgControl)Form).rtbMessageMainText.ScrollToCaret();
            Form.Refresh();
            System.Windows.Forms.Application.DoEvents();
        }

        internal override Color BgColor
        {
            get
            {
                if (Form != null)
                {
                    return ((ctrlMsgControl)Form).rtbMessageMainText.BackColor;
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
                    ((ctrlMsgControl)Form).rtbMessageMainText.BackColor = value;
                }
            }
        }
    }
}
