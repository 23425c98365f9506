/*
 * Static helpers that reach into Solid Edge part and assembly COM objects through dynamic calls: a
 * coordinate system by index, an object's grandparent, the edges of an occurrence's first body
 * shell, and 3D relations with their suppression flag. The object getters catch any exception and
 * return null, so callers must check for null.
 */
using System;
using SolidEdge.Part.Interop;
using SolidEdge.Assembly.Interop;

namespace AlleVia.SMAP.Base.Unicad
{
  public partial class SEObjectFunctions
  {

    #region Get SE SubObjects

    public static dynamic GetCSCOMObjectByIndex(dynamic oDoc, int index)
    {
      try
      {
        dynamic oCSys = GetDocumentCoordinateSystems(oDoc);
        // The runtime type of the collection picks the interop cast; any other type falls through
        // to null.
        if (oCSys is global::SolidEdge.Part.Interop.CoordinateSystems) return ((global::SolidEdge.Part.Interop.CoordinateSystems)oCSys).Item(index);
        if (oCSys is global::SolidEdge.Assembly.Interop.CoordinateSystems) return ((global::SolidEdge.Assembly.Interop.CoordinateSystems)oCSys).Item(index);
      }
      catch (Exception)
      {
        return null;
      }
      return null;
    }
    public static dynamic GetDoubleParent(dynamic oObject)
    {
      try
      {
        return oObject.Parent.Parent;
      }
      catch (Exception)
      {
        return null;
      }
    }
    public static dynamic GetObjectEdges(dynamic oObject)
    {
      try
      {
        // Only the first model's body and its first shell are read, so edges on other shells are
        // not returned.
        if (oObject is Occurrence || oObject is Occurrence) return oObject.OccurrenceDocument.Models(1).Body.Shells(1).Edges;
        // A tube reaches its document through its parent's OccurrenceDocument.
        if (oObject is global::SolidEdge.Assembly.Interop.Tube) return oObject.Parent.OccurrenceDocument.Models(1).Body.Shells(1).Edges;
        return null;
      }
      catch (Exception)
      {
        return null;
      }
    }
    public static dynamic GetObjectRelations(dynamic oObject)
    {
      try
      {
        return oObject.Relations3D;
      }
      catch (Exception)
      {
        return null;
      }
    }
    public static Boolean IsRelationOK(dynamic oRelation)
    {
      // A suppressed relation counts as OK whatever its status; otherwise only a status of 1
      // passes.
      if (oRelation.Suppress == true) return true;
      if ((int)oRelation.Status == 1) return true;
      return false;
    }
    public static Boolean GetRelationSupressStatus(dynamic oRelation)
    {
      return oRelation.Suppress == true;
    }
    public static void SetRelationSupressStatus(dynamic oRelation, Boolean Value)
    {
      oRelation.Suppress = Value;
    }
    #endregion


  }
}
