namespace AlleVia.Common.Windows
{
    using System.Drawing;

    /// <summary>
    /// Helpers for packing window-message parameters and drag boxes.
    /// </summary>
    public static class NumberExtensions
    {
        /// <summary>
        /// Puts value into the high word of number; the low word of number stays.
        /// </summary>
        public static int SetHighOrder(this int number, short value) => (number & 0xFFFF) | (value << 16);

        /// <summary>
        /// The rectangle of the given size whose centre is the point.
        /// </summary>
        public static Rectangle RectangeByCenter(this Point center, Size size) => new Rectangle(center.X - size.Width / 2, center.Y - size.Height / 2, size.Width, size.Height);
    }
}
