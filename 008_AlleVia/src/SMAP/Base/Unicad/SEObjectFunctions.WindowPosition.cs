/*
 * Static helpers for Solid Edge automation through late-bound COM objects: flipping an assembly
 * relation, reading an occurrence's reference key, and getting or setting the position of a
 * document's first window. The first two catch exceptions and report false or null, while the
 * window methods let exceptions propagate.
 */
using Microsoft.VisualBasic;
using System;
using System.Reflection;

using System.Windows.Forms;
using SolidEdgeAssembly = SolidEdge.Assembly.Interop;
using SolidEdge.Framework.Interop;

using System.Drawing;
namespace AlleVia.SMAP.Base.Unicad
{
    //*----------------------------------------------------------------------------------
    //* SE Object Functions
    //*_________________ _________________________________________________________________
    public partial class SEObjectFunctions
    {
        public static bool FlipRelation(dynamic oRelation)
        {
            try
            {
                // Suppress is set before the flip and cleared after it, and an exception from any
                // of the three steps goes to the fallback.
                oRelation.Suppress = true;
                oRelation.Flip();
                oRelation.Suppress = false;
                return true;
            }
            catch (System.Exception ex)
            {
                // The fallback inverts NormalsAligned under the same suppression, so the method
                // returns false only when both approaches throw.
                try
                {
                    oRelation.Suppress = true;
                    oRelation.NormalsAligned = !oRelation.NormalsAligned;
                    oRelation.Suppress = false;
                    return true;
                }
                catch
                {
                    return false;
                }
            }
        }
        public static Array GetOccurrenceRefKeyArray(object oCOMOcc)
        {
            try
            {
                object BodyKey = null;
                // This buffer is passed by ref to GetReferenceKey, and it is returned unchanged if
                // the object matches neither type check.
                Array RefKeyArray = Array.CreateInstance(typeof(Byte), 50);
                if (oCOMOcc is SolidEdgeAssembly.Occurrence)
                {
                    ((SolidEdgeAssembly.Occurrence)(oCOMOcc)).GetReferenceKey(ref RefKeyArray, ref BodyKey);
                }
                else if (oCOMOcc is global::SolidEdge.Assembly.Interop.Occurrence)
                {
                    ((global::SolidEdge.Assembly.Interop.Occurrence)(oCOMOcc)).GetReferenceKey(ref RefKeyArray, ref BodyKey);

                }
                return RefKeyArray;
            }
            catch (System.Exception ex)
            {
                return null;
            }
        }
        public static System.Drawing.Point GetDocumentWindowPosition(dynamic oDoc)
        {
            int X = oDoc.Windows.Item(1).Left;
            int Y = oDoc.Windows.Item(1).Top;
            // Negative coordinates are clamped to zero, so a window at (-8, 20) yields (0, 20).
            if (X < 0) { X = 0; }
            if (Y < 0) { Y = 0; }
            return new System.Drawing.Point(X, Y);
        }
        public static void SetDocumentWindowPosition(dynamic oDoc, System.Drawing.Point Position)
        {
            oDoc.Windows.Item(1).Left = Position.X;
            oDoc.Windows.Item(1).Top = Position.Y;
            // This pumps the Windows Forms message queue before returning.
            System.Windows.Forms.Application.DoEvents();
        }
    }
}
