/*
 * Builds the argument line passed to an external workflow program, and shows Win32 message boxes
 * that stay on top. The ExtProgram constructor fills in source and destination status, revision
 * and version from the workflow function, and the public setters can override some of these
 * values. CreateCML then joins all six values with spaces. APIMessageBox calls user32 MessageBox
 * directly, with no owner window and the topmost flag set.
 */
using System;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Base;
using System.Windows.Forms;

namespace AlleVia.SMAP.Utilities
{
    public class ExtProgram
    {
        private const string sNone = "None";
        private FunctionTypes eFce;

        private string sSStatus;
        private string sSRevision;
        private string sSVersion;

        private string sDStatus;
        private string sDRevision;
        private string sDVersion;

        private string sFilePath;

        public ExtProgram(FunctionTypes eFunction)
        {
            eFce = eFunction;

            // Statuses are wrapped in double quotes so a status name with spaces stays a single
            // argument. Revisions and versions are left unquoted.
            sSStatus = "\"" + sNone + "\"";
            sDStatus = "\"" + sNone + "\"";

            sSRevision = sNone;
            sDRevision = sNone;
            sSVersion = sNone;
            sDVersion = sNone;

            // Function types not listed here keep "None" in every slot. CheckOut and SubmitART
            // also reset the destination revision and version to "0".
            switch (eFunction)
            {
                case FunctionTypes.CheckOut:
                case FunctionTypes.SubmitART:
                    sDStatus = "\"" + StatusResolver.GetStatus(STATUS.STATUS_ART) + "\"";
                    sDRevision = "0";
                    sDVersion = "0";
                    break;

                case FunctionTypes.Freeze:
                    sSStatus = "\"" + StatusResolver.GetStatus(STATUS.STATUS_VISA) + "\"";
                    sDStatus = "\"" + StatusResolver.GetStatus(STATUS.STATUS_NONE_STATUS) + "\"";
                    break;
                case FunctionTypes.Approve:
                case FunctionTypes.Reject:
                    sSStatus = "\"" + StatusResolver.GetStatus(STATUS.STATUS_VISA) + "\"";
                    sDStatus = "\"" + StatusResolver.GetStatus(STATUS.STATUS_ART) + "\"";
                    break;
                case FunctionTypes.SubmitVIS:
                    sSStatus = "\"" + StatusResolver.GetStatus(STATUS.STATUS_VISA) + "\"";
                    break;
            }
        }

        /// <summary>
        /// Setters store the value as given, so callers must add the surrounding quotes themselves
        /// to match the constructor's format. Source revision and source version have no setters,
        /// so they always stay "None".
        /// </summary>
        public string SourceStatus
        {
            set { sSStatus = value; }
            get { return sSStatus; }
        }

        public string DestinationStatus
        {
            set { sDStatus = value; }
            get { return sDStatus; }
        }

        public string DestinationRevision
        {
            set { sDRevision = value; }
            get { return sDRevision; }
        }

        public string DestinationVersion
        {
            set { sDVersion = value; }
            get { return sDVersion; }
        }

        /// <summary>
        /// Create a string representation of the workflow sourceStatus-destinationStatus-sourceRevision-destinationRevision-sourceVersion-destinationVersion
        /// </summary>
        public string CreateCML()
        {
            // For Freeze this yields the quoted VISA status, the quoted none-status, then "None
            // None None None".
            return sSStatus + " " + sDStatus + " " + sSRevision + " " + sDRevision + " " + sSVersion + " " + sDVersion;
        }

        public string CreateXML()
        {
            return null;
        }
    }

    public class APIMessageBox
    {
        /// <summary>
        /// CharSet.Auto selects the Unicode MessageBoxW entry point on current Windows. The return
        /// value is the Win32 ID of the button that was pressed.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "MessageBox", SetLastError = true, CharSet = System.Runtime.InteropServices.CharSet.Auto)]
        public static extern int MessageBoxAPI(int hWnd, String txt, String caption, int Typ);

        /// <summary>
        /// These values are the standard Win32 MB_* style flags, combined with bitwise OR.
        /// </summary>
        const int MB_OK = 0x000;
        const int MB_ICONERROR = 0x0010;
        const int MB_ICONEXLAMATION = 0x0030;
        const int MB_TOPMOST = 0x00040000;

        public static int TopMostMessageBox(string sMessageText, string sMessageCaption, System.Windows.Forms.MessageBoxButtons Buttons, System.Windows.Forms.MessageBoxIcon Icon)
        {
            // An hWnd of 0 gives the box no owner window. MB_TOPMOST keeps it above other windows
            // even when this application is not in front.
            return MessageBoxAPI(0, sMessageText, sMessageCaption, MB_TOPMOST | ConvertButtonsEnum(Buttons) | ConvertIconEnum(Icon));
        }
        /// <summary>
        /// Returns MB_OK for every input, so the box always shows a single OK button.
        /// </summary>
        private static int ConvertButtonsEnum(System.Windows.Forms.MessageBoxButtons Button)
        {
            return MB_OK;
        }

        private static int ConvertIconEnum(System.Windows.Forms.MessageBoxIcon Icon)
        {
            // MessageBoxIcon.Error and Stop share Hand's value, and Warning shares Exclamation's
            // value, so these cases also cover them. Every other icon maps to 0, which means no
            // icon.
            switch (Icon)
            {
                case MessageBoxIcon.Hand:
                    return MB_ICONERROR;
                case MessageBoxIcon.Exclamation:
                    return MB_ICONEXLAMATION;
            }
            return MB_OK;
        }
    }
}
