/*
 * Lets callers enumerate a sequence that may be null as an empty one.
 */
using System.Collections.Generic;
using System.Linq;

namespace AlleVia.Common.Extensions
{
	public static class EnumerableExtensions
	{
		public static IEnumerable<T> EmptyIfNull<T>(this IEnumerable<T> source) => source ?? Enumerable.Empty<T>();
	}
}
