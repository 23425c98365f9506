using System.Drawing;

namespace AlleVia.SMAP.Utilities
{
    /// <summary>
    /// The images of this library. The pictures are not in the tree: each is a blank placeholder
    /// of the size it is shown in.
    /// </summary>
    internal static class Resources
    {
        internal static Bitmap PartsManagement_Splash_Background => new Bitmap(480, 320);

        internal static Bitmap Siemens_Splash_Background => new Bitmap(480, 320);

        internal static Bitmap RenvoLia_Logo => new Bitmap(120, 60);
    }
}
