/*
 * Stores per-user text settings in an XML file and keeps the state of IStateSavable controls in
 * it. Values live in a dictionary that the constructor fills from the file. The plain indexer
 * changes only memory and raises PropertyChanged, while Save writes the whole dictionary back. The
 * sync indexer reloads before a read or saves after a write. SaveControls and LoadControls walk a
 * control tree and store each savable control's state under a key built from its path.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace AlleVia.Common.Persistence
{
	/// <summary>
	/// Settings kept in the per-user file AlleVia\Settings.xml of a special folder: Roaming in the roaming
	/// application data, Local in the local one. A new instance reads what an earlier one saved.
	/// </summary>
	public class SettingsManager : ISettingsManager
	{
		private readonly string _file;
		private readonly Dictionary<string, string> _values = new Dictionary<string, string>();

		/// <summary>
		/// Roaming and Local are made once, when the class is first used, and hold separate values
		/// that meet only through their file.
		/// </summary>
		public static SettingsManager Roaming { get; } = new SettingsManager(Environment.SpecialFolder.ApplicationData);

		public static SettingsManager Local { get; } = new SettingsManager(Environment.SpecialFolder.LocalApplicationData);

		public SettingsManager(Environment.SpecialFolder folder)
		{
			_file = Path.Combine(Environment.GetFolderPath(folder), "AlleVia", "Settings.xml");
			Load();
		}

		public event PropertyChangedEventHandler PropertyChanged;

		public string this[string key]
		{
			get { return _values.TryGetValue(key, out var value) ? value : null; }
			set
			{
				// An unchanged value raises no event; null removes the key, so setting null on a
				// missing key does nothing.
				if (this[key] == value) return;
				if (value == null) _values.Remove(key);
				else _values[key] = value;
				PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(key));
			}
		}

		public string this[string key, bool sync]
		{
			get
			{
				if (sync) Load();
				return this[key];
			}
			set
			{
				this[key] = value;
				if (sync) Save();
			}
		}

		public void Save()
		{
			Directory.CreateDirectory(Path.GetDirectoryName(_file));
			new XElement("settings", _values.Select(v => new XElement("setting", new XAttribute("key", v.Key), v.Value))).Save(_file);
		}

		public void LoadControls(Control root)
		{
			foreach (var control in Savables(root))
			{
				var state = this[StateKey(root, control)];
				if (state != null) ((IStateSavable)control).LoadState(state);
			}
		}

		public void SaveControls(Control root)
		{
			foreach (var control in Savables(root)) this[StateKey(root, control)] = ((IStateSavable)control).SaveState();
			Save();
		}

		private void Load()
		{
			// Load merges: keys in the file overwrite memory, keys absent from the file keep their
			// values, and a missing file leaves everything as it is.
			if (File.Exists(_file))
				foreach (var setting in XElement.Load(_file).Elements("setting")) _values[(string)setting.Attribute("key")] = setting.Value;
		}

		/// <summary>
		/// Pre-order walk: root first, then each child followed by its own descendants.
		/// </summary>
		private static IEnumerable<Control> Savables(Control control) =>
			(control is IStateSavable ? new[] { control } : new Control[0]).Concat(control.Controls.Cast<Control>().SelectMany(Savables));

		/// <summary>
		/// "Controls_" and the root's type, then the names on the way from root down to the control.
		/// </summary>
		private static string StateKey(Control root, Control control)
		{
			var path = "";
			// Walks up from the control to root, prefixing names. A control "grid" in panel "left"
			// of a root of type App.MainForm gives "Controls_App.MainForm/left/grid"; the root
			// itself gives "Controls_App.MainForm".
			for (; control != root; control = control.Parent) path = "/" + control.Name + path;
			return "Controls_" + root.GetType().FullName + path;
		}
	}
}
