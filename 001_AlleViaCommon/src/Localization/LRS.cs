using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using AlleVia.Common.LangResImpl;

namespace AlleVia.Common
{
	/// <summary>
	/// The localization service: a text is looked up by namespace and key in the current language from the
	/// registered providers, in the order they were added; where none has it, the caller's default is returned.
	/// With SAVEMODE on, the keys that fell back to their defaults are collected for Save.
	/// </summary>
	public class LRS : ILRS
	{
		private static readonly Dictionary<Language, string> Symbols = new Dictionary<Language, string>
		{
			{ Language.English, "en" }, { Language.German, "de" }, { Language.Czech, "cs" },
			{ Language.PORTUGUES, "pt" }, { Language.zh_cn, "zh" }, { Language.SLOVENIAN, "sl" }
		};

		private readonly object _lock = new object();
		private List<KeyValuePair<ILRSProvider, Recipe>> _providers = new List<KeyValuePair<ILRSProvider, Recipe>>();
		private readonly Dictionary<string, SortedDictionary<string, string>> _missing = new Dictionary<string, SortedDictionary<string, string>>();
		private Language _language = Language.English;

		public static LRS Instance => Singleton<LRS>.Instance;

		/// <summary>
		/// Raised after Language has been set to a different value.
		/// </summary>
		public event EventHandler LanguageChanged;

		public Language Language
		{
			get { return _language; }
			set
			{
				if (_language == value) return;
				_language = value;
				LanguageChanged?.Invoke(this, EventArgs.Empty);
			}
		}

		public bool SAVEMODE { get; set; }

		/// <summary>
		/// Adds a provider; its recipe (or, without one, Recipe.DefaultRecipe) tells which languages to try
		/// after the asked one.
		/// </summary>
		public void AddProvider(ILRSProvider p, Recipe r = null)
		{
			lock (_lock)
				_providers = new List<KeyValuePair<ILRSProvider, Recipe>>(_providers) { new KeyValuePair<ILRSProvider, Recipe>(p, r) };
		}

		public string this[string ns, string key, string defaultValue] => this[ns, key, defaultValue, Language.Default];

		public string this[string ns, string key, string defaultValue, Language lang] => Find(ns, key, lang) ?? Missing(ns, key, defaultValue);

		public string this[string key, string defaultValue, Language lang] => this[null, key, defaultValue, lang];

		public string this[string ns, string key, string property, string defaultValue] => this[ns, key + "." + property, defaultValue, Language.Default];

		public string this[string key, string defaultValue] => this[null, key, defaultValue, Language.Default];

		public string GetEnum(string ns, Type enumType, object value)
		{
			var name = Enum.ToObject(enumType, value).ToString();
			return this[ns, enumType.Name + "." + name, name];
		}

		public string GetEnum<E>(E value) => GetEnum("ENUMS", typeof(E), value);

		public string GetEnum<E>(string ns, E value) => GetEnum(ns, typeof(E), value);

		public IDictionary<Language, string> GetEnumTranslations<TEnum>(string ns, TEnum value) => GetTranslations(ns, typeof(TEnum).Name + "." + value, value.ToString());

		/// <summary>
		/// The text in every language; a language no provider has it for gets the default, or is left out when
		/// the default is null.
		/// </summary>
		public IDictionary<Language, string> GetTranslations(string ns, string key, string defaultValue)
		{
			var result = new Dictionary<Language, string>();
			foreach (Language lang in Enum.GetValues(typeof(Language)))
			{
				var text = lang == Language.Default ? null : Find(ns, key, lang) ?? defaultValue;
				if (text != null) result[lang] = text;
			}
			return result;
		}

		public IDictionary<Language, string> GetTranslations(string key) => GetTranslations(null, key, null);

		/// <summary>
		/// Writes the collected fallbacks, one file per namespace in the temp folder, in ResourceProvider's format,
		/// ready to be translated. DebugOnly writes only under a debugger.
		/// </summary>
		public void Save(bool DebugOnly)
		{
			if (!SAVEMODE || DebugOnly && !Debugger.IsAttached) return;
			lock (_missing)
				foreach (var ns in _missing)
					File.WriteAllLines(Path.Combine(Path.GetTempPath(), ns.Key + ".lrs"),
						new[] { "[" + LangToSymbol(_language) + "]" }.Concat(ns.Value.Select(t => t.Key + "=" + t.Value)));
		}

		public static string LangToSymbol(Language lng) => Symbols.TryGetValue(lng, out var symbol) ? symbol : "";

		public static Language LangFromSymbol(string symbol) => Symbols.FirstOrDefault(s => string.Equals(s.Value, symbol, StringComparison.OrdinalIgnoreCase)).Key;

		/// <summary>
		/// The language of a Windows locale id; Default for one that is not among the languages.
		/// </summary>
		public static Language LangFromLCID(int lcid)
		{
			try
			{
				return LangFromSymbol(new CultureInfo(lcid).TwoLetterISOLanguageName);
			}
			catch (ArgumentException)
			{
				return Language.Default;
			}
		}

		public static bool IsLangLatin(Language lng) => lng != Language.zh_cn;

		private string Find(string ns, string key, Language lang)
		{
			if (lang == Language.Default) lang = _language;
			foreach (var p in _providers)
				foreach (var l in (p.Value ?? Recipe.DefaultRecipe).Chain(lang))
				{
					var text = p.Key.GetString(ns ?? "", key, l);
					if (text != null) return text;
				}
			return null;
		}

		private string Missing(string ns, string key, string defaultValue)
		{
			if (SAVEMODE && defaultValue != null)
				lock (_missing)
				{
					if (!_missing.TryGetValue(ns ?? "", out var texts)) _missing[ns ?? ""] = texts = new SortedDictionary<string, string>();
					texts[key] = defaultValue;
				}
			return defaultValue;
		}
	}
}
