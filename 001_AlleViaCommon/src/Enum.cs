using System.Collections.Generic;
using System.Linq;

namespace AlleVia.Common
{
	/// <summary>
	/// Typed helpers for the enum T.
	/// </summary>
	public static class Enum<T> where T : struct
	{
		public static IEnumerable<T> GetValues() => System.Enum.GetValues(typeof(T)).Cast<T>();
	}
}
