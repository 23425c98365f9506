/*
 * Reads and writes the size and state of a document's first window, and reads an object's geometry
 * and type, all through late-bound dynamic calls. Setters pump pending window messages after each
 * change, and the two object readers turn any failure into a sentinel.
 */
namespace AlleVia.SMAP.Base.Unicad
{
    public partial class SEObjectFunctions
    {
        public static System.Drawing.Size GetDocumentWindowSize(object oDoc)
        {
            // Item(1) selects the first window in the document's Windows collection, and both
            // dimensions come from it.
            int width = ((dynamic)oDoc).Windows.Item(1).Width;
            int height = ((dynamic)oDoc).Windows.Item(1).Height;
            return new System.Drawing.Size(width, height);
        }

        public static void SetDocumentWindowSize(object oDoc, System.Drawing.Size Size)
        {
            ((dynamic)oDoc).Windows.Item(1).Width = Size.Width;
            ((dynamic)oDoc).Windows.Item(1).Height = Size.Height;
            // DoEvents processes queued window messages so the resize is handled before the caller
            // continues.
            System.Windows.Forms.Application.DoEvents();
        }

        public static short GetDocumentWindowState(object oDoc)
        {
            return ((dynamic)oDoc).Windows.Item(1).WindowState;
        }

        public static void SetDocumentWindowState(object oDoc, short State)
        {
            ((dynamic)oDoc).Windows.Item(1).WindowState = State;
            System.Windows.Forms.Application.DoEvents();
        }

        public static object GetObjectGeometry(object oPartObject)
        {
            try
            {
                return ((dynamic)oPartObject).Geometry;
            }
            catch (System.Exception)
            {
                // Any exception, such as a missing Geometry member, yields null instead of
                // propagating.
                return null;
            }
        }

        public static int GetObjectType(object oSEObject)
        {
            try
            {
                return (int)((dynamic)oSEObject).Type;
            }
            catch (System.Exception)
            {
                // -1 signals failure, including a Type value that cannot be cast to int.
                return -1;
            }
        }
    }
}
