using System;

namespace AlleVia.Common
{
	/// <summary>
	/// The one shared instance of T, made on first use.
	/// </summary>
	public static class Singleton<T> where T : new()
	{
		private static readonly Lazy<T> _instance = new Lazy<T>(() => new T());

		public static T Instance => _instance.Value;
	}
}
