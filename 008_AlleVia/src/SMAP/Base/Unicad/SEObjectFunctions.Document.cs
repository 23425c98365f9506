/*
 * Wraps late-bound Solid Edge COM calls on objects and documents so that exceptions become
 * sentinel results (-1, false, null or igUnknownDocument) or, for recompute, are ignored. Each
 * method stands alone, takes a dynamic object and reads or invokes one member. Assembly
 * occurrences are redirected to their OccurrenceDocument before coordinate systems or face styles
 * are read.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.FileIO;
using SolidEdge.Framework.Interop;
using SolidEdge.Geometry.Interop;

namespace AlleVia.SMAP.Base.Unicad
{
    public partial class SEObjectFunctions
    {

#region ------ General Object Functions ------

        public static int GetObjectIndex(dynamic oSEObject)
        {
            try
            {
                // Any missing Index member or unconvertible value throws, which the catch turns
                // into -1.
                return Convert.ToInt32(oSEObject.Index);
            }
            catch (System.Exception ex)
            {
                return -1;
            }
        }

        public static bool ObjectDelete(ref dynamic oSEObject)
        {
            try
            {
                // Deletes through COM first, then releases the wrapper, then clears the caller's
                // variable through ref. If Delete throws, the object is neither released nor
                // cleared, and false is returned.
                oSEObject.Delete();
                General.ReleaseComObject(oSEObject);
                oSEObject = null;

                return true;
            }
            catch
            {
                return false;
            }
        }

        public static Faces GetFetaureSideFaces(dynamic oFeature)
        {
            try
            {
                // A feature without SideFaces, or a value not convertible to Faces, throws and
                // yields null.
                return oFeature.SideFaces;
            }
            catch (System.Exception ex)
            {
                return null;
            }
        }

        public static bool SetSeekWriteAccess(dynamic oDoc, bool bValue)
        {
            try
            {
                // The object is passed through GetObjectDocument before SeekWriteAccess is called;
                // any exception along the way gives false.
                GetObjectDocument(oDoc).SeekWriteAccess(bValue);

                return true;
            }
            catch (System.Exception ex)
            {
                return false;
            }
        }

        public static void DocumentRecompute(dynamic oDoc)
        {
            try
            {
                // Failures are swallowed, so callers get no signal that recompute did not run.
                oDoc.Recompute();
            }
            catch (System.Exception ex)
            {
            }
        }

        public static bool ActDocSave(dynamic oApp, bool bUseStartCommand = true)
        {
            try
            {
                // A read-only active document returns false before any command or save is
                // attempted.
                if (oApp.ActiveDocument.ReadOnly) { return false; }

                if (bUseStartCommand == true)
                {
                    // Runs numeric command 57603 through the application rather than calling Save;
                    // true only means the call returned without throwing.
                    oApp.StartCommand(57603);
                }
                else
                {
                    oApp.ActiveDocument.Save();
                }


                return true;
            }
            catch (System.Exception ex)
            {
                return false;
            }
        }

        public static DocumentTypeConstants GetDocumentType(dynamic oDoc)
        {
            try
            {
                return (DocumentTypeConstants)oDoc.Type;
            }
            catch (System.Exception ex)
            {
                return DocumentTypeConstants.igUnknownDocument;
            }
        }
        public static object GetDocumentCoordinateSystems(dynamic oDoc)
        {
            try
            {
                // An Occurrence is swapped for its OccurrenceDocument, and the coordinate systems
                // are read from that document.
                if ((oDoc is global::SolidEdge.Assembly.Interop.Occurrence))
                {
                    object oOccDoc = ((global::SolidEdge.Assembly.Interop.Occurrence)(oDoc)).OccurrenceDocument;
                    return ((dynamic)oOccDoc).CoordinateSystems;
                }
                else
                {
                    return oDoc.CoordinateSystems;
                }
            }
            catch (System.Exception ex)
            {
                return null;
            }
        }

        public static FaceStyles GetDocumentFaceStyles(dynamic oDoc)
        {
            try
            {
                if ((oDoc is global::SolidEdge.Assembly.Interop.Occurrence))
                {
                    object oOccDoc = ((global::SolidEdge.Assembly.Interop.Occurrence)(oDoc)).OccurrenceDocument;
                    return ((FaceStyles)(((dynamic)oOccDoc).FaceStyles));
                }
                else
                {
                    return ((FaceStyles)(oDoc.FaceStyles));
                }
            }
            catch (System.Exception ex)
            {
                return null;
            }
        }

        public static SelectSet GetDocumentSelectSet(dynamic oDoc)
        {
            try
            {
                // The cast throws for objects that are not a SolidEdgeDocument, such as
                // occurrences, giving null; the select set comes from the owning application.
                return ((SolidEdgeDocument)(oDoc)).Application.ActiveSelectSet;
            }
            catch (System.Exception ex)
            {
                return null;
            }
        }
        
#endregion

    }
}
