namespace AlleVia.Common.UserInterfaces.Controls
{
	/// <summary>
	/// Objects that put localized texts on themselves and can be localized again after a language
	/// change.
	/// </summary>
	public interface ILocalizable
	{
		void Localize(ILRS Lrs);

		object GetOldLocalizer();
	}
}
