namespace AlleVia.Common.LangResImpl
{
	/// <summary>
	/// A source of localized texts for LRS.
	/// </summary>
	public interface ILRSProvider
	{
		/// <summary>
		/// The text for key in namespace ns and language lang, or null when this provider has none.
		/// </summary>
		string GetString(string ns, string key, Language lang);
	}
}
