/*
 * Writes report messages to a log file through a FileLogMan instead of showing them. Each message
 * becomes one plain line, built from its first non-empty text field plus the application name, and
 * styling is ignored. The board never has a visible window or parent, Clear removes nothing, and
 * SaveFile closes the log.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;

using AlleVia.SMAP.Base;
namespace AlleVia.SMAP.UI
{
    class BoardFile : BoardBase
    {
        private FileLogMan oLogMan;

        internal override void Clear()
        {
        }

        private string strFolder = "";
        private readonly string strFileName = "";

        public BoardFile(string Path, bool UseDateInLogFile)
        {
            strFolder = Path;
            if (strFolder.Length == 0)
            {
                strFolder = AppDomain.CurrentDomain.BaseDirectory;
            }

            oLogMan = new FileLogMan(strFolder, "", UseDateInLogFile)
            {
                LogMode = LogMan.LOG_MODE.FILE
            };
        }

        public override Control ParentControl
        {
            get
            {
                return null;
            }
            set
            {

            }
        }

        internal override void ShowMessage(ReportingMessage Message)
        {
            string s = "";

            string AppName = " [";
            string AppNameEnd = "]";
            if (Strings.Len(Message.AppNameText) == 0)
            {
                AppName = " ";
                AppNameEnd = " ";
            }

            // Only the first non-empty field is logged, in the order main, info, tip, error.
            // Strings.Len counts null as zero, and if every field is empty an empty string is
            // still passed to the log.
            if (Strings.Len(Message.MainText) > 0)
            {
                // Example: MainText "Done" with AppNameText "Calc" gives "Done  [Calc]". With an
                // empty application name the brackets become spaces, so the line is "Done"
                // followed by three spaces.
                s = Message.MainText + " " + AppName + Message.AppNameText + AppNameEnd;
            }
            else if (Strings.Len(Message.InfoText) > 0)
            {
                s = Message.InfoText + " " + AppName + Message.AppNameText + AppNameEnd;
            }
            else if (Strings.Len(Message.TipText) > 0)
            {
                s = Message.TipText + " " + AppName + Message.AppNameText + AppNameEnd;
            }
            else if (Strings.Len(Message.ErrText) > 0)
            {
                s = Message.ErrText + " " + AppName + Message.AppNameText + AppNameEnd;
            }
            oLogMan.Log(s, MsgBoxStyle.OkOnly, LogMan.LOG_MODE.ALL, null);
        }

        internal override bool Visible
        {
            get{return false;}
            set{}
        }

        internal void SaveFile()
        {
            oLogMan.CloseLog(true);
        }
    }
}
