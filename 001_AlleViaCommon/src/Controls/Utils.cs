/*
 * Window and focus helpers for WinForms: restoring a form to its previous state and bringing it
 * forward, finding the focused control within a control tree, and sending a single key through
 * SendKeys.
 */
namespace AlleVia.Common.Controls
{
    using System;
    using System.Linq;
    using System.Windows.Forms;

    public static class Utils
    {
        /// <summary>
        /// SendKeys treats these characters as special; wrapping one in braces sends it as-is, e.g.
        /// '+' becomes "{+}".
        /// </summary>
        private const string SEND_IN_BRACES_KEYS = "+^%~()[]{}";

        public static void RestoreAndBringToForeground(Form form)
        {
            // Minimizing first means the state set below is always a real change away from
            // Minimized.
            if (form.WindowState != FormWindowState.Minimized)
            {
                form.WindowState = FormWindowState.Minimized;
            }

            AlleVia.Common.Windows.PInvoke.WINDOWPLACEMENT lpwndpl = new AlleVia.Common.Windows.PInvoke.WINDOWPLACEMENT();
            // Win32 requires length to hold the structure size before GetWindowPlacement is
            // called.
            lpwndpl.length = System.Runtime.InteropServices.Marshal.SizeOf(lpwndpl);
            AlleVia.Common.Windows.PInvoke.GetWindowPlacement(form.Handle, ref lpwndpl);
            // This flag is set when the window was maximized before it was minimized, so it goes
            // back to maximized instead of normal.
            if ((lpwndpl.flags & AlleVia.Common.Windows.PInvoke.WINDOWPLACEMENT_RESTORETOMAXIMIZED) == AlleVia.Common.Windows.PInvoke.WINDOWPLACEMENT_RESTORETOMAXIMIZED)
            {
                form.WindowState = FormWindowState.Maximized;
            }
            else
            {
                form.WindowState = FormWindowState.Normal;
            }
            form.Activate();
        }

        /// <summary>
        /// Follows children whose ContainsFocus is true down to the deepest one; returns null if
        /// nothing under parent has focus.
        /// </summary>
        public static Control FocusedControl(Control parent)
        {
            if (parent == null)
                return null;
            foreach (Control child in parent.Controls)
            {
                if (child.ContainsFocus)
                    return FocusedControl(child);
            }
            if (parent.ContainsFocus)
                return parent;
            else
                return null;
        }

        /// <summary>
        /// Checks Focused on each control, searching the whole tree depth-first; a null baseCtrl
        /// throws.
        /// </summary>
        public static Control GetFocusedControlWithoutParent(Control baseCtrl)
        {
            if (baseCtrl.Focused)
                return baseCtrl;
            Control result;
            foreach (Control c in baseCtrl.Controls)
            {
                if (c.Focused) return c;
                if (c.Controls.Count > 0)
                {
                    result = GetFocusedControlWithoutParent(c);
                    if (result != null)
                        return result;
                }
            }
            return null;
        }

        public static void SendKey(char key)
        {
            SendKeys.Send(SEND_IN_BRACES_KEYS.Contains(key) ? "{" + key + "}" : key.ToString());
        }
    }
}
