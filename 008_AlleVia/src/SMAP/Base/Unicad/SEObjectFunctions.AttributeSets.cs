/*
 * Gets Solid Edge attribute sets or an attribute query for any object and returns null whenever
 * access throws. For assembly, part, sheet metal and weldment documents, the sets come from the
 * document's first reference plane; any other object is read through late binding.
 */
using System;
using SolidEdge.Assembly.Interop;
using SolidEdge.Framework.Interop;
using SolidEdge.Part.Interop;

namespace AlleVia.SMAP.Base.Unicad
{
    public partial class SEObjectFunctions
    {
        public static AttributeSets GetObjectAttributeSets(object oObject)
        {
            try
            {
                // Each document type is checked in turn; the sets of reference plane 1
                // (collections here are 1-based) stand in for the document's own.
                if (oObject is AssemblyDocument asmDoc)
                {
                    return asmDoc.AsmRefPlanes.Item(1).AttributeSets;
                }

                if (oObject is PartDocument prtDoc)
                {
                    return prtDoc.RefPlanes.Item(1).AttributeSets;
                }

                if (oObject is SheetMetalDocument smtDoc)
                {
                    return smtDoc.RefPlanes.Item(1).AttributeSets;
                }

                if (oObject is WeldmentDocument welDoc)
                {
                    return welDoc.RefPlanes.Item(1).AttributeSets;
                }

                // An object without an AttributeSets member throws at run time, and the catch
                // turns that into null.
                return ((dynamic)oObject).AttributeSets;
            }
            catch (Exception)
            {
                return null;
            }
        }
        public static AttributeQuery GetObjectAttributeSetQuery(object oObject)
        { 
            try
            { 
                // Late bound as well, so any object lacking AttributeQuery yields null.
                return ((dynamic)oObject).AttributeQuery;
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
