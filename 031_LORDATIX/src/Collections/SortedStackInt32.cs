/*
 * Hands out, for each string key, the smallest free integer from 0 to capacity-1, and returns it
 * to the pool when the key is removed.
 */
using System.Collections.Generic;

namespace LORDATIX.Collections
{
	public class SortedStackInt32
	{
		private readonly List<int> moAvailableItems;
		private readonly Dictionary<string, int> moUsedItems;

		public SortedStackInt32(int aiCapacity)
		{
			moAvailableItems = new List<int>(aiCapacity);
			moUsedItems = new Dictionary<string, int>();

			for(int loCounter = 0; loCounter < aiCapacity; loCounter++)
			{
				moAvailableItems.Add(loCounter);
			}
		}

		public int AddItem(string asKey)
		{
			// With capacity 3, adding a, b and c gives 0, 1 and 2; after b is removed, the next
			// AddItem returns 1.
			int loIndex = moAvailableItems[0];

			moUsedItems.Add(asKey, loIndex);
			moAvailableItems.RemoveAt(0);
			return loIndex;
		}

		public void RemoveItem(string asKey)
		{
			if(moUsedItems.TryGetValue(asKey, out int loIndex))
			{
				moAvailableItems.Add(loIndex);
				moAvailableItems.Sort();
				moUsedItems.Remove(asKey);
			}
		}
	}
}
