using System.Windows.Forms;

using System.Security;
using System.Security.Permissions;

using System.Xml.Serialization;

namespace DevComponents.DotNetBar.SuperGrid
{
}
