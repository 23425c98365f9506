using System;
using AlleVia.Common.LangResImpl;

namespace AlleVia.Common.UserInterfaces.Controls
{
	/// <summary>
	/// The localization service as forms use it: ILRS plus recipes, language symbols and the
	/// language-changed event that FormC re-localizes on.
	/// </summary>
	public interface ILRSx : ILRS
	{
		event EventHandler LanguageChanged;

		void Reset();
		void AddRecipe(Recipe R);
		void AddRecipe(string R);
		void Save();
		string LangToSymbol(Language lng);
		Language LangFromSymbol(string lngsym);
		string GetStrUncoded(string ns, string id, string property, string defaultValue, Language lng);
	}
}
