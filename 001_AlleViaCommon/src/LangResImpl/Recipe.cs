using System.Collections.Generic;

namespace AlleVia.Common.LangResImpl
{
	/// <summary>
	/// Language fallbacks for lookups: which language to try when a text is missing in another one. Its text form
	/// pairs language symbols, e.g. "cs=en;de=en".
	/// </summary>
	public class Recipe
	{
		private readonly Dictionary<Language, Language> _fallbacks = new Dictionary<Language, Language>();

		/// <summary>
		/// Used for providers added without a recipe of their own.
		/// </summary>
		public static Recipe DefaultRecipe { get; } = new Recipe();

		public static Recipe Load(string text)
		{
			var recipe = new Recipe();
			foreach (var pair in text.Split(';'))
			{
				var langs = pair.Split('=');
				if (langs.Length == 2) recipe._fallbacks[LRS.LangFromSymbol(langs[0].Trim())] = LRS.LangFromSymbol(langs[1].Trim());
			}
			return recipe;
		}

		/// <summary>
		/// Takes over the other recipe's fallbacks; where both name one for the same language, the other's wins.
		/// </summary>
		public void MergeWith(Recipe other)
		{
			foreach (var fallback in other._fallbacks) _fallbacks[fallback.Key] = fallback.Value;
		}

		/// <summary>
		/// The language itself, then its fallbacks in turn, each once.
		/// </summary>
		internal IEnumerable<Language> Chain(Language lang)
		{
			var seen = new HashSet<Language>();
			while (seen.Add(lang))
			{
				yield return lang;
				if (!_fallbacks.TryGetValue(lang, out var next)) break;
				lang = next;
			}
		}
	}
}
