/*
 * Fans one message stream out to several output boards chosen by flags. The constructor builds a
 * board for each MSGBOARD_CLASSTYPE flag found in the requested type and stores it in xBoards,
 * keyed by that flag. Later calls such as ShowMessage, Clear, Visible and Dispose loop over that
 * table. ShowMessage turns text and a format into a ReportingMessage held in xMessage, then hands
 * it to every board; BoardBase.GetTextFromMessage turns such a message into one styled line. Key
 * presses from the interactive boards are relayed out through evKeyPressed, which
 * WaitForKeyAndClose uses to block until a key is pressed.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Unicad;

namespace AlleVia.SMAP.UI
{
    public class MsgClass : IDisposable
    {
        private readonly MSGBOARD_CLASSTYPE xMsgBoardClassType;
        private readonly string xFileName;
        private ReportingMessage xMessage;
        private readonly CADMaster xCADMaster;
        /// <summary>
        /// Keyed by the single flag each board was created for. Each flag is added at most once in
        /// the constructor, so Hashtable.Add never meets a duplicate key here.
        /// </summary>
        private readonly System.Collections.Hashtable xBoards = new System.Collections.Hashtable();
        private readonly Form xParentForm;

        public MsgClass(MSGBOARD_CLASSTYPE MsgBoardType, Form ParentForm = null, string WindowText = "", Control ParentControl = null, CADMaster CADMaster = null, string FileName = "", bool UseDateInLogFile = true)
        {
            xMsgBoardClassType = MsgBoardType;
            xParentForm = ParentForm;

            // Each test passes when every bit of that flag is already set in MsgBoardType, and
            // several tests can pass for one combined value.
            if ((MsgBoardType | MSGBOARD_CLASSTYPE.FLOATING_MSGBOARD) == MsgBoardType)
            {
                xBoards.Add(MSGBOARD_CLASSTYPE.FLOATING_MSGBOARD, new BoardFloating(WindowText));
                ((BoardBase)xBoards[MSGBOARD_CLASSTYPE.FLOATING_MSGBOARD]).evKeyPressed += xBoard_KeyPressed;
            }

            if ((MsgBoardType | MSGBOARD_CLASSTYPE.FIXED_MSGBOARD) == MsgBoardType)
            {
                xBoards.Add(MSGBOARD_CLASSTYPE.FIXED_MSGBOARD, new BoardFixed(WindowText));
                ((BoardBase)xBoards[MSGBOARD_CLASSTYPE.FIXED_MSGBOARD]).evKeyPressed += xBoard_KeyPressed;
            }

            if ((MsgBoardType | MSGBOARD_CLASSTYPE.CONTROL_MSGBOARD) == MsgBoardType)
            {
                xBoards.Add(MSGBOARD_CLASSTYPE.CONTROL_MSGBOARD, new BoardControl(ParentControl));
                ((BoardBase)xBoards[MSGBOARD_CLASSTYPE.CONTROL_MSGBOARD]).evKeyPressed += xBoard_KeyPressed;
            }

            if ((MsgBoardType | MSGBOARD_CLASSTYPE.STATUSBAR_MSGBOARD) == MsgBoardType)
            {
                // The status bar and file boards get no key handler, so key presses reach
                // evKeyPressed only from floating, fixed and control boards.
                xBoards.Add(MSGBOARD_CLASSTYPE.STATUSBAR_MSGBOARD, new BoardStatusBar());
            }

            if ((MsgBoardType | MSGBOARD_CLASSTYPE.FILE_MSGBOARD) == MsgBoardType)
            {
                // FileName stays null unless the file flag is set.
                xFileName = FileName;
                xBoards.Add(MSGBOARD_CLASSTYPE.FILE_MSGBOARD, new BoardFile(FileName, UseDateInLogFile));
            }
        }

        private bool xbSilentMode;
        public bool SilentMode
        {
            get
            {
                return xbSilentMode;
            }

            set
            {
                xbSilentMode = value;
            }
        }

        public string FileName
        {
            get
            {
                return xFileName;
            }
        }

        public MSGBOARD_CLASSTYPE MsgBoardClassType
        {
            get
            {
                return xMsgBoardClassType;
            }
        }

        public void WaitForKeyAndClose()
        {

            // The | operators bind tighter than &&, so this reads: not silent, and the type equals
            // exactly FIXED_MSGBOARD or FLOATING_MSGBOARD. A combined type skips the wait
            // entirely.
            if (SilentMode == false && xMsgBoardClassType == MSGBOARD_CLASSTYPE.FIXED_MSGBOARD | xMsgBoardClassType == MSGBOARD_CLASSTYPE.FLOATING_MSGBOARD)
            {
                var argB = true;
                Visible = argB;
                ShowMessage("", MSGBOARD_TEXTFORMAT.MSGBRD_TEXT_TIPINNL, "");
                ShowMessage(LocalLRS.GetStr("strWaitForKey"), MSGBOARD_TEXTFORMAT.MSGBRD_TEXT_TIPINNL, "");
                AllowClose = true;
                evKeyPressed += KeyPressHandler2;
                // Pumps the message loop until KeyPressHandler2 hides the boards on the next
                // relayed key press. The 10 ms sleep keeps the loop from spinning without pause.
                while (Visible == true)
                {
                    Application.DoEvents();
                    Thread.Sleep(10);
                }
                // Unsubscribing stops later key presses from hiding the boards again.
                evKeyPressed -= KeyPressHandler2;
            }
        }


        private void KeyPressHandler2(object sender, KeyPressEventArgs e)
        {
            var argB = false;
            Visible = argB;
        }


        /// <summary>
        /// Pushes xMessage to every board. The parent form's active control is captured first and
        /// refocused afterwards, so focus ends on that control once the boards are shown and
        /// updated.
        /// </summary>
        private ReportingMessage ShowMessage()
        {

            Control C = null;
            if (xParentForm != null)
            {
                C = xParentForm.ActiveControl;
            }

            if (Visible == false)
            {
                var argB = true;
                Visible = argB;
            }

            DictionaryEntry item;
            foreach (DictionaryEntry item_loopVariable in xBoards)
            {
                item = item_loopVariable;
                ((BoardBase)item.Value).ShowMessage(xMessage);
            }

            if (xParentForm != null)
            {
                xParentForm.Focus();
                if (C != null)
                {
                    C.Focus();
                }
            }

            return xMessage;

        }


        public void ShowMessage(string MessageText, MSGBOARD_TEXTFORMAT MessageType, string AppName = "")
        {

            // In silent mode the message is dropped and nothing is shown.
            if (xbSilentMode == false)
            {

                // Each format uses a different ReportingMessage constructor, which places
                // MessageText in a different slot. A format not listed here leaves the previous
                // xMessage, which is then shown again.
                switch (MessageType)
                {
                    case MSGBOARD_TEXTFORMAT.MSGBRD_TEXT_INFO:
                        {
                            xMessage = new ReportingMessage("", "", "", AppName, MessageText);
                            break;
                        }

                    case MSGBOARD_TEXTFORMAT.MSGBRD_TEXT_TIPINNL:
                        {
                            xMessage = new ReportingMessage("", MessageText, AppName);
                            break;
                        }

                    case MSGBOARD_TEXTFORMAT.MSGBRD_TEXT_MAIN:
                        {
                            xMessage = new ReportingMessage(MessageText, AppName);
                            break;
                        }

                    case MSGBOARD_TEXTFORMAT.MSGBRD_TEXT_ERROR:
                        {
                            xMessage = new ReportingMessage("", "", MessageText, AppName);
                            break;
                        }
                }

                ShowMessage();


            }
        }

        public ReportingMessage Message
        {
            get
            {
                return xMessage;
            }
            set
            {
                xMessage = value;
            }
        }

        public delegate void evKeyPressedEventHandler(object sender, KeyPressEventArgs e);
        public event evKeyPressedEventHandler evKeyPressed;

        private bool xAllowClose = true;
        public bool AllowClose
        {
            get
            {
                return xAllowClose;
            }
            set
            {
                xAllowClose = value;
                // Boards that are not BoardFloating instances fail the cast, and the exception is
                // swallowed. The setting therefore reaches only BoardFloating boards.
                foreach (System.Collections.DictionaryEntry item in xBoards)
                {
                    try
                    {
                        ((BoardFloating)item.Value).AllowClose = value;
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        public void ShowBoard(bool bClearOnStart = false)
        {
            try
            {
                if (xbSilentMode == false)
                {
                    if (bClearOnStart == true)
                    {
                        // Clearing happens before the boards become visible. Any exception from
                        // either step is discarded.
                        Clear();
                    }

                    Visible = true;

                }
            }
            catch (Exception)
            {
            }
        }

        public void Refresh()
        {

            DictionaryEntry item;
            foreach (DictionaryEntry item_loopVariable in xBoards)
            {
                item = item_loopVariable;
                // For an exact fixed or floating type, each board is treated as a BoardFloating,
                // and its form is selected before the refresh.
                if (xMsgBoardClassType == MSGBOARD_CLASSTYPE.FIXED_MSGBOARD | xMsgBoardClassType == MSGBOARD_CLASSTYPE.FLOATING_MSGBOARD)
                {
                    ((BoardFloating)item.Value).Form.Select();
                }

                ((BoardBase)item.Value).Refresh();
            }

        }

        /// <summary>
        /// Calls SaveFile on each file board without disposing any board, unlike Dispose.
        /// </summary>
        public void CloseAllLogFiles()
        {

            DictionaryEntry item;
            BoardBase Board = null;
            foreach (DictionaryEntry item_loopVariable in xBoards)
            {
                item = item_loopVariable;
                Board = (BoardBase)item.Value;
                if (Board is BoardFile)
                {
                    ((BoardFile)Board).SaveFile();
                }
            }
        }

        public bool Visible
        {
            get
            {
                DictionaryEntry item;
                foreach (DictionaryEntry item_loopVariable in xBoards)
                {
                    item = item_loopVariable;
                    // Reports only the first board in the Hashtable's enumeration order, which
                    // Hashtable does not define. With no boards, the result is false.
                    return ((BoardBase)item.Value).Visible;
                }

                return false;
            }
            set
            {
                DictionaryEntry item;
                foreach (DictionaryEntry item_loopVariable in xBoards)
                {
                    item = item_loopVariable;
                    ((BoardBase)item.Value).Visible = value;
                }
            }
        }

        public Control ParentControl
        {
            set
            {
                DictionaryEntry item;
                foreach (DictionaryEntry item_loopVariable in xBoards)
                {
                    item = item_loopVariable;
                    ((BoardBase)item.Value).ParentControl = value;
                }
            }
        }

        public void Dispose()
        {
            DictionaryEntry item;
            BoardBase Board = null;

            foreach (DictionaryEntry item_loopVariable in xBoards)
            {
                item = item_loopVariable;
                Board = (BoardBase)item.Value;
                // File boards get SaveFile before their Dispose, so disposing a MsgClass, for
                // example at the end of a using block, also saves them.
                if (Board is BoardFile)
                {
                    ((BoardFile)Board).SaveFile();
                }

                Board.Dispose();
            }
        }

        public void Clear()
        {
            DictionaryEntry item;
            foreach (DictionaryEntry item_loopVariable in xBoards)
            {
                item = item_loopVariable;
                ((BoardBase)item.Value).Clear();
            }
        }

        public System.Drawing.Color BgColor
        { set

            {

                DictionaryEntry item;
                foreach (DictionaryEntry item_loopVariable in xBoards)
                {
                    item = item_loopVariable;
                    ((BoardBase)item.Value).BgColor = value;
                }
            }
        }

        /// <summary>
        /// Relays a board's key press to subscribers of this class, keeping the board as sender.
        /// </summary>
        void xBoard_KeyPressed(object sender, KeyPressEventArgs e)
        {
            if (evKeyPressed != null)
            {
                evKeyPressed(sender, e);
            }
        }
    }

    /// <summary>
    /// Base for each output board. It holds the board's control in Form, relays key and close
    /// events through the Raise methods, and supplies GetTextFromMessage for turning a
    /// ReportingMessage into one styled line.
    /// </summary>
    internal abstract class BoardBase : IDisposable
    {
        internal Control Form;

        internal Control Parent;

        public delegate void evFormClosedEventHandler(object sender, EventArgs e);
        public delegate void evKeyPressedEventHandler(object sender, KeyPressEventArgs e);
        public event evKeyPressedEventHandler evKeyPressed;

        public event evFormClosedEventHandler evFormClosed;

        protected Type FormType;

        abstract internal bool Visible { get; set; }

        abstract internal void ShowMessage(ReportingMessage Message);

        abstract public Control ParentControl { set; get; }

        abstract internal void Clear();

        /// <summary>
        /// Requires Form to be non-null.
        /// </summary>
        internal virtual void Refresh()
        {
            Form.Refresh();
        }

        /// <summary>
        /// When Form is a frmMsgFloating, it is first marked closable; for other control types the
        /// cast throws and is ignored. Form is disposed either way.
        /// </summary>
        protected void Dispose(bool disposing)
        {
            if (disposing && Form != null)
            {
                try
                {
                    ((frmMsgFloating)Form).AllowClose = true;
                }
                catch (Exception)
                {
                }
                Form.Dispose();
            }
        }

        public virtual void Dispose()
        {
            Dispose(true);
        }

        internal void RaiseEvent_KeyPressed(object sender, KeyPressEventArgs e)
        {
            if (evKeyPressed != null)
            {
                evKeyPressed(sender, e);
            }
        }

        internal void RaiseEvent_FormClosed(object sender, EventArgs e)
        {
            if (evFormClosed != null)
            {
                evFormClosed(sender, e);
            }
        }

        /// <summary>
        /// The base ignores colour changes and reports Transparent. Boards that support a
        /// background colour override it.
        /// </summary>
        internal virtual Color BgColor
        {
            get
            {
                return Color.Transparent;
            }

            set
            {
            }
        }

        /// <summary>
        /// Picks the first non-empty text in the order main, info, tip, error, and sets the text,
        /// font style and colour for it. Example: MainText Saved with AppNameText CAD gives
        /// "&gt;Saved  [CAD]" in regular black. An empty app name swaps the brackets for single
        /// spaces.
        /// </summary>
        internal void GetTextFromMessage(ReportingMessage Message, ref string sText, ref System.Drawing.FontStyle Font, ref System.Drawing.Color color)
        {
            string StartBrace = " [";
            string EndBrace = "]";
            if (Message.AppNameText.Length == 0)
            {
                StartBrace = " ";
                EndBrace = " ";
            }

            // Strings.Len treats null as zero length, so a missing text is simply skipped.
            if (Microsoft.VisualBasic.Strings.Len(Message.MainText) > 0)
            {
                sText = ">" + Message.MainText + " " + StartBrace + Message.AppNameText + EndBrace;
                Font = System.Drawing.FontStyle.Regular;
                color = Color.Black;
            }
            else if (Microsoft.VisualBasic.Strings.Len(Message.InfoText) > 0)
            {
                sText = Message.InfoText + " " + StartBrace + Message.AppNameText + EndBrace;
                Font = System.Drawing.FontStyle.Italic;
                color = Color.Black;
            }
            else if (Microsoft.VisualBasic.Strings.Len(Message.TipText) > 0)
            {
                sText = "::" + Message.TipText + " " + StartBrace + Message.AppNameText + EndBrace;
                Font = System.Drawing.FontStyle.Regular;
                color = Color.DarkGreen;
            }
            else if (Microsoft.VisualBasic.Strings.Len(Message.ErrText) > 0)
            {
                sText = Message.ErrText + " " + StartBrace + Message.AppNameText + EndBrace;
                Font = System.Drawing.FontStyle.Italic;
                color = Color.Red;
            }

            // When every text is empty, sText keeps the caller's value and only gains the line
            // break, and the font and colour are left as passed in.
            sText = sText + "\r\n";

        }
    }
}
