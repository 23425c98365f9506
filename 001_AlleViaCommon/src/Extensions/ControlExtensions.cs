/*
 * Simulates a left click with button-down and button-up messages, and clips the system drag
 * rectangle around a point to the control.
 */
namespace AlleVia.Common.Extensions
{
    using AlleVia.Common.Windows;
    using System.Drawing;
    using System.Windows.Forms;

    public static class ControlExtensions
    {
        public static void PerformMouseClick(this Control control, short x, short y)
        {
            // Casting through ushort keeps a negative x out of the high word, which holds y.
            int lParam = ((int)(ushort)x).SetHighOrder(y);

            PInvoke.SendMessage(control.Handle, PInvoke.WM_LBUTTONDOWN, PInvoke.MK_LBUTTON, lParam);
            PInvoke.SendMessage(control.Handle, PInvoke.WM_LBUTTONUP, 0, lParam);
        }

        public static Rectangle GetDragRectangle(this Control control, Point startPoint) => Rectangle.Intersect(control.DisplayRectangle, startPoint.RectangeByCenter(SystemInformation.DragSize));
    }
}
