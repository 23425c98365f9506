// Stand-in for DotNetBar's tree (DevComponents.AdvTree), built on TreeView. Only what the project calls.
using System.Windows.Forms;

namespace DevComponents.AdvTree
{
    public enum eColorSchemeStyle { Office2007 }

    /// <summary>A tree view with a colour scheme.</summary>
    public class AdvTree : TreeView
    {
        public eColorSchemeStyle ColorSchemeStyle { get; set; }
    }
}
