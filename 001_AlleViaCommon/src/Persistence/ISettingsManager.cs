using System.ComponentModel;
using System.Windows.Forms;

namespace AlleVia.Common.Persistence
{
	/// <summary>
	/// A store of text settings by key (null for a missing one). PropertyChanged names the key that changed.
	/// </summary>
	public interface ISettingsManager : INotifyPropertyChanged
	{
		string this[string key] { get; set; }

		/// <summary>
		/// With sync the store is kept in step with its file: reading reloads it first, writing saves it after.
		/// </summary>
		string this[string key, bool sync] { get; set; }

		void Save();

		/// <summary>
		/// Gives each IStateSavable control of root (root included) the state SaveControls kept for it.
		/// </summary>
		void LoadControls(Control root);

		/// <summary>
		/// Keeps the state of each IStateSavable control of root (root included) and saves the store.
		/// </summary>
		void SaveControls(Control root);
	}
}
