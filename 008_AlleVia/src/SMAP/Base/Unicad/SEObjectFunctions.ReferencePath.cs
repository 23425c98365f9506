using System;
using System.Collections;

namespace AlleVia.SMAP.Base.Unicad
{
    // Class that contains functions related to Solid Edge's objects and files.
    public partial class SEObjectFunctions
    {
        public static ArrayList GetReferenceObjectsPath(Object oTopLevelDoc, Object oRefObject, Boolean bIgnoreParts = false, Boolean bOnlyVisible = true)
        {
            const Int32 iReferenceObjectType = -768828720;
            const Int32 iPartObjectType = -1879909117;

            try
            {
                dynamic o = null;
                ArrayList oSEObjects = new ArrayList();
                // Use this value to count the length of path in order to check if the object is in a loop state.
                Int32 iPathLength = 0;
                Int32 iPathLimit = 100; // Upper limit of the path length.

                if (oRefObject != null)
                {
                    o = oRefObject;

                    // We need at least one object on the ref set to support in-place activation. Start
                    // at the end of the ref set and work our way up.
                    if (o.Type == iReferenceObjectType)
                    {
                        do
                        {
                            if (o.ImmediateParent == null)
                            {
                                break;
                            }

                            // Include when either visibility matches the flag or visibility is not
                            // required, and the item is not a part while parts are ignored;
                            // non-short-circuit operators evaluate both sides.
                            if (((bOnlyVisible == o.Object.Visible) | !bOnlyVisible) & !(bIgnoreParts & (o.Object.Type == iPartObjectType)))
                            {
                                oSEObjects.Add(o.Object);
                            }

                            // Each hop counts toward the limit, so a circular chain of references
                            // raises after more than 100 steps instead of looping forever.
                            o = o.ImmediateParent;

                            // This part is to judge the situation that the link between ref-set is in a loop state.
                            // In that case the upper loop would keep going and never end.
                            iPathLength++;
                            if (iPathLength > iPathLimit)
                            {
                                // The thrown exception is caught below, so a looping chain returns
                                // an empty list rather than null.
                                throw new Exception();
                            }
                        }
                        while (o.Type == iReferenceObjectType);

                        // After the loop the current reference is unwrapped to its underlying
                        // object before checking whether it is an occurrence.
                        if (o is global::SolidEdge.Framework.Interop.Reference)
                        {
                            o = o.Object;
                        }

                        if (o is global::SolidEdge.Assembly.Interop.Occurrence)
                        {
                            if (((bOnlyVisible == o.Visible) | !bOnlyVisible) & !(bIgnoreParts & (o.Type == iPartObjectType)))
                            {
                                oSEObjects.Add(o);
                            }

                            // Every occurrence moves up to its owning document, whether or
                            // not it was included.
                            o = o.Parent.Parent;
                        }
                    }
                    else
                    {
                        // Walking stops at the top-level document or when GetObjectType reports 3
                        // or 1.
                        while (GetObjectType(o) != 3 && GetObjectType(o) != 1 && !Object.ReferenceEquals(o, oTopLevelDoc))
                        {
                            if (((bOnlyVisible == o.Visible) | !bOnlyVisible) & !(bIgnoreParts & (o.Type == iPartObjectType)))
                            {
                                oSEObjects.Add(o);
                            }

                            o = o.Parent.Parent;

                            // This part is to judge the situation that the link is in a loop state.
                            // In that case the root will never be document and the upper loop will keep doing and never end.
                            iPathLength++;
                            if (iPathLength > iPathLimit)
                            {
                                throw new Exception();
                            }
                        }
                    }

                    if (oSEObjects.Count > 0)
                    {
                        // This cast throws for a non-document, which also yields an empty list.
                        if (((global::SolidEdge.Framework.Interop.SolidEdgeDocument)o).InPlaceActivated)
                        {
                            oSEObjects.AddRange(GetDocumentObjectPath(o));
                        }
                        else
                        {
                            oSEObjects.Add(o);
                        }
                    }

                    return oSEObjects;
                }
                else
                {
                    // Null is returned only when no object was passed in; any failure returns an
                    // empty list.
                    return null;
                }
            }
            catch (Exception)
            {
                return new ArrayList();
            }
        }
    }
}
