// Stand-in for Solid Edge's Geometry type library (SolidEdge.Geometry.Interop).
namespace SolidEdge.Geometry.Interop
{
    /// <summary>The stand-in keeps no geometry; no body is ever handed out.</summary>
    public class Body { public void GetRange(ref System.Array MinRangePoint, ref System.Array MaxRangePoint) { throw new System.NotSupportedException(); } }
    public class Faces { }
}
