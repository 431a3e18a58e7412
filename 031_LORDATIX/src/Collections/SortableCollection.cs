/*
 * Keeps the backing List<T> so Sort reorders the items in place; a list passed in is shared, not
 * copied.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace LORDATIX.Collections
{
	public class SortableCollection<T> : Collection<T>
	{
		readonly List<T> _list;

		public SortableCollection() : this(new List<T>())
		{ }

		public SortableCollection(List<T> list) : base(list)
		{
			_list = list;
		}

		public void Sort()
		{
			_list.Sort();
		}
	}
}
