// Stand-in for Solid Edge's property automation library (SolidEdge.PropAuto.Interop) and its file-properties
// object (ProgId "SolidEdge.FileProperties"), which reads and writes a document file's property sets unopened.
namespace SolidEdge.PropAuto.Interop
{
    public enum PropertyIDs { igSumInfoTitle = 2, igSumInfoSubject = 3, igSumInfoAuthor = 4 }
}
