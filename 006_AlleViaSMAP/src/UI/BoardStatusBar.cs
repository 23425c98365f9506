/*
 * Sends report messages to the CAD application's status bar, keeping only the text and dropping
 * style and color. The board tracks visibility itself: hiding it blanks the bar, and while it is
 * hidden ShowMessage ignores messages.
 */
using System.Drawing;
using System.Windows.Forms;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Unicad;
namespace AlleVia.SMAP.UI
{
    class BoardStatusBar : BoardBase
    {

        /// <summary>
        /// Captured once when the board is constructed, so later changes to PDMCad.CADMaster are
        /// not seen.
        /// </summary>
        private readonly CADMaster xCADMaster = PDMCad.CADMaster;
        /// <summary>
        /// Starts false, so nothing reaches the status bar until Visible is set to true.
        /// </summary>
        private bool xVisible;

        internal override bool Visible
        {

            get { return xVisible; }
            set
            {
                xVisible = value;
                if (!value)
                {
                    xCADMaster.CADAppStatusBarText = "";
                }
            }
        }

        internal override void Clear()
        {
            xCADMaster.CADAppStatusBarText = "";
        }

        internal override void ShowMessage(ReportingMessage Message)
        {
            string MessageText = "";
            FontStyle Style = FontStyle.Regular;
            Color TextColor = new Color();
            if (xVisible)
            {
                GetTextFromMessage(Message, ref MessageText, ref Style, ref TextColor);
                xCADMaster.CADAppStatusBarText = MessageText;
            }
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

    }
}
