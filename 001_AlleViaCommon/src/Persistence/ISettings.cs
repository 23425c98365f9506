namespace AlleVia.Common
{
	/// <summary>
	/// Per-user settings by key.
	/// </summary>
	public interface ISettings
	{
		string GetUserSetting(string key, string defaultValue);

		void SetUserSetting(string key, string value);
	}
}
