/*
 * Holds the separate text parts of one report message: main, info, tip, error and the application
 * name. Each board picks which parts to show, and any part a constructor does not set stays null.
 */
namespace AlleVia.SMAP.UI
{
    public class ReportingMessage
    {
        private string xMainText;
        private string xInfoText;
        private string xTipText;
        private string xAppNameText;
        private string xErrText;

        public string MainText
        {
            get { return xMainText; }
            set { xMainText = value; }
        }

        public string AppNameText
        {
            get { return xAppNameText; }
            set { xAppNameText = value; }
        }


        public string InfoText
        {
            get { return xInfoText; }
            set { xInfoText = value; }
        }

        public string TipText
        {
            get { return xTipText; }
            set { xTipText = value; }
        }

        public string ErrText
        {
            get { return xErrText; }
            set { xErrText = value; }
        }

        /// <summary>
        /// A single argument is taken as the error text, not the main text.
        /// </summary>
        public ReportingMessage(string ErrText)
        {
            xErrText = ErrText;
        }

        public ReportingMessage(string MainText, string AppNameText)
        {
            xMainText = MainText;
            xAppNameText = AppNameText;
        }

        public ReportingMessage(string MainText, string InfoText, string AppNameText)
        {
            xMainText = MainText;
            xInfoText = InfoText;
            xAppNameText = AppNameText;
        }

        /// <summary>
        /// The application name comes after the tip here, while in the three-argument form it
        /// follows the info text.
        /// </summary>
        public ReportingMessage(string MainText, string InfoText, string TipText, string AppNameText)
        {
            xMainText = MainText;
            xInfoText = InfoText;
            xAppNameText = AppNameText;
            xTipText = TipText;
        }

        /// <summary>
        /// Sets every part. BoardFile logs only the first non-empty of main, info, tip and error,
        /// so the error text reaches the file only when the other three are empty.
        /// </summary>
        public ReportingMessage(string MainText, string InfoText, string TipText, string AppNameText, string ErrText)
        {
            xMainText = MainText;
            xInfoText = InfoText;
            xAppNameText = AppNameText;
            xTipText = TipText;
            xErrText = ErrText;
        }
    }
}
