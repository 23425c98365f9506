/*
 * Contract of the localization service. The indexers look up a text by namespace and key,
 * optionally in a given language, and return the caller's default on a miss. The other members set
 * the current language, register providers with their fallback recipes and save collected misses.
 * They also build enum texts, and translations of a key keyed by language.
 */
using System;
using System.Collections.Generic;
using AlleVia.Common.LangResImpl;

namespace AlleVia.Common
{
	/// <summary>
	/// Localized texts by namespace and key. Each lookup returns the caller's default when no provider has the text.
	/// </summary>
	public interface ILRS
	{
		string this[string ns, string key, string defaultValue] { get; }
		string this[string ns, string key, string defaultValue, Language lang] { get; }
		string this[string key, string defaultValue, Language lang] { get; }
		string this[string ns, string key, string property, string defaultValue] { get; }
		string this[string key, string defaultValue] { get; }

		Language Language { get; set; }
		bool SAVEMODE { get; set; }
		void Save(bool DebugOnly);
		void AddProvider(ILRSProvider p, Recipe r);

		string GetEnum(string ns, Type enumType, object value);
		string GetEnum<E>(E value);
		string GetEnum<E>(string ns, E value);
		IDictionary<Language, string> GetEnumTranslations<TEnum>(string ns, TEnum value);
		IDictionary<Language, string> GetTranslations(string ns, string key, string defaultValue);
		IDictionary<Language, string> GetTranslations(string key);
	}
}
