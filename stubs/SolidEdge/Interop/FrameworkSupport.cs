// Stand-in for Solid Edge's FrameworkSupport type library (SolidEdge.FrameworkSupport.Interop): a dimension in
// the variable table, kept like any variable of the document.
using SolidEdge.StandIn;

namespace SolidEdge.FrameworkSupport.Interop
{
    public class Dimension : VariableObject
    {
        internal Dimension(Document doc, VariableData v) : base(doc, v) { }
        public string VariableTableName { get { return Name; } }
        public string get_Name(object NameType) { return Name; }
    }
}
