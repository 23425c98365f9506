// Stand-in for DotNetBar (DevComponents.DotNetBar.SuperGrid): a SuperGrid file that part 003 re-declared, held here so the type stands once.
using System.Windows.Forms;

using System.Security;
using System.Security.Permissions;

using System.Xml.Serialization;

namespace DevComponents.DotNetBar.SuperGrid
{
}
