/*
 * Declares the user32 functions GetWindowPlacement and SendMessage, with the mouse-message and
 * window-placement constants their callers pass.
 */
namespace AlleVia.Common.Windows
{
    using System;
    using System.Drawing;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The user32 calls and constants that the controls use.
    /// </summary>
    public static class PInvoke
    {
        public const int WM_LBUTTONDOWN = 0x0201;
        public const int WM_LBUTTONUP = 0x0202;
        /// <summary>
        /// MK_LBUTTON goes in wParam of a mouse message to say the left button is held.
        /// </summary>
        public const int MK_LBUTTON = 0x0001;
        public const int WINDOWPLACEMENT_RESTORETOMAXIMIZED = 0x0002;

        [StructLayout(LayoutKind.Sequential)]
        public struct WINDOWPLACEMENT
        {
            /// <summary>
            /// Set length to Marshal.SizeOf of this struct before calling GetWindowPlacement, as
            /// Win32 requires.
            /// </summary>
            public int length;
            public int flags;
            public int showCmd;
            public Point ptMinPosition;
            public Point ptMaxPosition;
            public Rectangle rcNormalPosition;
        }

        [DllImport("user32.dll")]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool GetWindowPlacement(IntPtr hWnd, ref WINDOWPLACEMENT lpwndpl);

        /// <summary>
        /// For mouse messages lParam carries x in its low word and y in its high word; SetHighOrder
        /// in NumberExtensions packs the y.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern IntPtr SendMessage(IntPtr hWnd, int msg, int wParam, int lParam);
    }
}
