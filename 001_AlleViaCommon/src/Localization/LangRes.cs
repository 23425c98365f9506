using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace AlleVia.Common
{
	/// <summary>
	/// Designer component that localizes the texts of the components given to SetLRSable: at EndInit, when
	/// CallInEndInit is set, each one's Text is looked up in Namespace (else the namespace of Parent's type) under
	/// "ControlClass.name", with the designer's text as the default. Components set to LRSOption.No keep their text.
	/// </summary>
	public class LangRes : Component, ISupportInitialize
	{
		private readonly Dictionary<object, LRSOption> _options = new Dictionary<object, LRSOption>();
		private readonly Dictionary<object, string> _defaults = new Dictionary<object, string>();
		private readonly Dictionary<object, string> _localized = new Dictionary<object, string>();

		public LangRes()
		{
		}

		public LangRes(IContainer container) : this()
		{
			container.Add(this);
		}

		public string ControlClass { get; set; }

		public string Namespace { get; set; }

		public Control Parent { get; set; }

		public bool CallInEndInit { get; set; }

		public void SetLRSable(object component, LRSOption option) => _options[component] = option;

		public void BeginInit()
		{
		}

		public void EndInit()
		{
			if (CallInEndInit) Localize();
		}

		private void Localize()
		{
			var ns = string.IsNullOrEmpty(Namespace) ? Parent?.GetType().Namespace : Namespace;
			foreach (var option in _options)
			{
				var component = option.Key;
				var properties = TypeDescriptor.GetProperties(component);
				var name = properties["Name"]?.GetValue(component) as string;
				var text = properties["Text"];
				if (option.Value == LRSOption.No || string.IsNullOrEmpty(name) || text == null || text.IsReadOnly || text.PropertyType != typeof(string)) continue;
				// The designer's text stays the default, so a later EndInit in another language starts from it again;
				// a text set since the last run (e.g. by a command attached later) is the new default.
				var current = (string)text.GetValue(component);
				if (!_localized.TryGetValue(component, out var localized) || current != localized) _defaults[component] = current;
				text.SetValue(component, _localized[component] = LRS.Instance[ns, ControlClass + "." + name, _defaults[component]]);
			}
		}
	}
}
