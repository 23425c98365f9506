namespace AlleVia.Common
{
	/// <summary>
	/// A control whose state (size, expansion, ...) is kept between runs as a text.
	/// </summary>
	public interface IStateSavable
	{
		string SaveState();

		void LoadState(string OldState);
	}
}
