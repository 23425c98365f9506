using System;
using System.Collections;
using Assembly = SolidEdge.Assembly;
using Framework = SolidEdge.Framework;

namespace AlleVia.SMAP.Base.Unicad
{
    public partial class SEObjectFunctions
    {
        /// <summary>
        /// Any failure in the late-bound read, such as a null object or a missing visible member,
        /// returns false, so false means hidden or unreadable.
        /// </summary>
        public static bool GetObjectVisibility(object oSEObject)
        {
            try
            {
                return Convert.ToBoolean(((dynamic)oSEObject).Visible);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Failures are swallowed, so the caller cannot tell whether the visibility was actually
        /// set.
        /// </summary>
        public static void SetObjectVisibility(object oSEObject, bool bValue)
        {
            try
            {
                ((dynamic)oSEObject).Visible = bValue;
            }
            catch (Exception)
            {
            }
        }

        public static object GetObjectFromReference(object oRef)
        {
            // expects oRef to be a Reference object

            try
            {
                return ((dynamic)oRef).Object;
            }
            catch (Exception)
            {
                return null;
            }
        }

        private static object locGetTopMostDoc(object oStartDoc, Framework.Interop.Reference oRef)
        {
            // returns the top most document given a start document
            // typically the start document is an IPartDocument
            // the IPartDocument is returned if there is no host assembly
            // if the part is in an assembly the AssemblyDocument is returned
            // if the part is in an assembly of a sub-assembly, the top most assembly is returned

            var oTopMostDoc = oStartDoc;
            // Buffer of 16 doubles that receives the placement matrix on each call; its values are
            // not used here.
            var Matrix = Array.CreateInstance(typeof(double), 16);
            try
            {
                // The loop exits when no container is returned or through an exception, which is
                // swallowed, and the current document is returned.
                while (true)
                {
                    object oContainer = oTopMostDoc;
                    ((dynamic)oTopMostDoc).GetContainerDocumentAndMatrixOfIPADoc(ref oContainer, ref Matrix);
                    if (oContainer == null)
                    {
                        break;
                    }
                    oTopMostDoc = oContainer;
                }
            }
            catch (Exception)
            {
            }

            return oTopMostDoc;
        }

        internal static ArrayList GetDocumentObjectPath(object oStartDoc)
        {
            // returns an arraylist containing the occurrences from the IPADoc up to the top most AssemblyDocument
            // index 0 is the occurrence holding the IPADoc
            // the last index is the AssemblyDocument

            var colPathArray = new ArrayList();

            // A null start document gives an empty list.
            if (oStartDoc == null)
            {
                return colPathArray;
            }

            // The start document may be a part or an assembly document.
            var oPaths = locGetDocumentPath(oStartDoc);
            // A document with no container gives an empty list, not the document itself.
            if (oPaths.Count > 1)
            {
                // Each adjacent pair is a child and its parent. Example: path [P, A1, Top] gives
                // the occurrence of P in A1, then of A1 in Top, then Top.
                for (int i = 0, loopTo = oPaths.Count - 2; i <= loopTo; i++)
                {
                    var sFileName = ((Framework.Interop.SolidEdgeDocument)oPaths[i]).FullName;
                    foreach (Assembly.Interop.Occurrence itmChild in ((Assembly.Interop.AssemblyDocument)oPaths[i + 1]).Occurrences)
                    {
                        // The start document may be held by a part occurrence; every container
                        // above it is held by a subassembly occurrence.
                        if (i == 0 || itmChild.Subassembly)
                        {
                            if (((object)itmChild.OccurrenceDocument).Equals(oPaths[i]))
                            {
                                colPathArray.Add(itmChild);
                                // Only the first match is kept. If no match is found, that level
                                // adds no entry, which shifts the later indexes.
                                break;
                            }
                        }
                    }
                }

                colPathArray.Add(oPaths[oPaths.Count - 1]);
            }

            return colPathArray;
        }

        private static ArrayList locGetDocumentPath(object oStartDoc)
        {
            // returns an arraylist containing parts documents to top most AssemblyDocument
            // index 0 is the IPADoc
            // the last index is the AssemblyDocument

            var colPathArray = new ArrayList();

            try
            {
                object oDoc = oStartDoc;
                var Matrix = Array.CreateInstance(typeof(double), 16);
                // The ref call replaces oDoc with its container, and null ends the walk. An
                // exception also ends it and keeps the documents collected so far.
                while (oDoc != null)
                {
                    colPathArray.Add(oDoc);
                    ((dynamic)oDoc).GetContainerDocumentAndMatrixOfIPADoc(ref oDoc, ref Matrix);
                }
            }
            catch (Exception)
            {
            }

            return colPathArray;
        }
    }
}
