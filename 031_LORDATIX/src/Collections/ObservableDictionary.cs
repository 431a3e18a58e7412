/*
 * A dictionary that raises CollectionChanged after Add, Remove and Clear unless AllowNotifications
 * is false.
 */
using System.Collections.Generic;
using System.Collections.Specialized;

namespace LORDATIX.Collections
{
	/// <summary>
	/// See http://stackoverflow.com/questions/3758212/why-doesnt-dictionary-inotifycollectionchanged-implement-notifycollectionchange.
	/// </summary>
	/// <typeparam name="TKey"></typeparam>
	/// <typeparam name="TItem"></typeparam>
	public class ObservableDictionary<TKey, TItem> : Dictionary<TKey, TItem>, INotifyCollectionChanged
	{
		public event NotifyCollectionChangedEventHandler CollectionChanged;

		protected virtual void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
		{
			if (CollectionChanged != null)
				CollectionChanged(this, e);
		}

		public bool AllowNotifications { get; set; } = true;

		
		/// <summary>
		/// These members hide the base ones rather than override them, so calls through a
		/// Dictionary or IDictionary reference change the data without raising any event.
		/// </summary>
		public new void Add(TKey aKey, TItem aValue)
		{
			// A duplicate key throws here, before any notification is raised.
			base.Add(aKey, aValue);

			if (AllowNotifications)
				OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, aValue));
		}

		public new bool Remove(TKey aoKey)
		{
			TItem aoItem;
			// The value is read before removal because it can no longer be fetched afterwards; an
			// absent key raises no event.
			TryGetValue(aoKey, out aoItem);
			var ret = base.Remove(aoKey);

			if (ret && AllowNotifications)
				OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, aoItem));

			return ret;
		}

		
		public new void Clear()
		{
			base.Clear();

			if (AllowNotifications)
				OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
		}
	}
}
