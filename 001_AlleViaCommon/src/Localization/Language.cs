namespace AlleVia.Common
{
	/// <summary>
	/// The languages of the user interface and of the catalogue data; the numbers are the language ids the
	/// databases store. Default (0) names no language: lookups made with it use the current one.
	/// </summary>
	public enum Language
	{
		Default,
		English,
		German,
		Czech,
		PORTUGUES,
		zh_cn,
		SLOVENIAN
	}
}
