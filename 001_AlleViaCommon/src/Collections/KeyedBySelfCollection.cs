using System.Collections.ObjectModel;

namespace AlleVia.Common.Collections
{
	/// <summary>
	/// A list of distinct items, each its own key, so Contains is a lookup.
	/// </summary>
	public class KeyedBySelfCollection<T> : KeyedCollection<T, T>
	{
		protected override T GetKeyForItem(T item) => item;
	}
}
