/*
 * A keyed collection whose key for each item comes from a delegate passed to the constructor, plus
 * a dictionary-style TryGetValue.
 */
using System;
using System.Collections.ObjectModel;

namespace LORDATIX.Collections
{
	public class GenericKeyedCollection<TKey, TItem> : KeyedCollection<TKey, TItem>
	{
		private readonly Func<TItem, TKey> KeySelector;

		public GenericKeyedCollection(Func<TItem, TKey> getKeyFunc)
		{
			KeySelector = getKeyFunc;
		}

		protected override TKey GetKeyForItem(TItem item)
		{
			return KeySelector(item);
		}

		public bool TryGetValue(TKey key, out TItem value)
		{
			// The key is looked up twice, by Contains and then by the indexer; a missing key gives
			// default.
			if (Contains(key))
			{
				value = this[key];
				return true;
			}
				else
			{
				value = default(TItem);
				return false;
			}
		}
	}
}
