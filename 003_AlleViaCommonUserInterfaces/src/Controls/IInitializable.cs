namespace AlleVia.Common.UserInterfaces.Controls
{
	/// <summary>
	/// Objects that need an Initialize call with run-time services before use.
	/// </summary>
	public interface IInitializable
	{
		bool IsInitialized();
	}
}
