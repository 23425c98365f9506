using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Administrator
{
	/// <summary>
	/// A tab of the Administrator main window. Exported with [AdministratorPlugin].
	/// </summary>
	public interface IAdministratorPlugin
	{
		string GUID { get; }
		string Name { get; }
		string Description { get; }
		Image Image { get; }
		Padding ControlPadding { get; }
		/// <summary>
		/// Tabs are sorted by ascending Order.
		/// </summary>
		int Order { get; }
		Control UserControl { get; }
		bool IsDirty { get; }

		void Initialize();
	}
}
