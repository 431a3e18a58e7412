/*
 * Adds collection-change and item-change notifications to KeyedCollection's lookup by key. The
 * constructor decides once, by reflection on TItem, which change interface to listen to, and
 * prefers the typed one. The add, replace, remove and clear overrides use that choice to attach or
 * detach the matching handler. Both handlers feed OnPropertyChanged. Both event raisers stay
 * silent while AllowNotifications is false, and the batch Remove uses this to report several
 * removals as one event.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;

namespace LORDATIX.Collections
{
	/// <summary>
	/// Items are keyed by their Key. CollectionChanged is raised on insert, replace, remove and on a
	/// non-empty clear. Item property changes are relayed as the typed PropertyChanged.
	/// </summary>
	public class ObservableKeyedCollection<TKey, TItem> : KeyedCollection<TKey, TItem>, INotifyCollectionChanged, ITypedNotifyPropertyChanged<TItem> where TItem : class, IKey<TKey>
	{
		public event GenericEventHandler<TItem, PropertyChangedEventArgs> PropertyChanged;

		public event NotifyCollectionChangedEventHandler CollectionChanged;

		/// <summary>
		/// True only when TItem implements INotifyPropertyChanged but not the typed interface, so
		/// at most one of the two flags is set.
		/// </summary>
		private bool HasPropertyChanged { get; }

		private bool HasTypedPropertyChanged { get; }

		/// <summary>
		/// When false, events are dropped rather than queued.
		/// </summary>
		public bool AllowNotifications { get; set; } = true;

		public ObservableKeyedCollection()
		{
			// GetInterfaces is read on the declared TItem, so an item whose runtime type adds an
			// interface that TItem lacks is not subscribed.
			if(typeof(TItem).GetInterfaces().Contains(typeof(ITypedNotifyPropertyChanged<TItem>)))
			{
				HasTypedPropertyChanged = true;
			}
			else if(typeof(TItem).GetInterfaces().Contains(typeof(INotifyPropertyChanged)))
			{
				HasPropertyChanged = true;
			}
		}

		protected override TKey GetKeyForItem(TItem item)
		{
			return item.Key;
		}

		protected void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
		{
			if(AllowNotifications)
			{
				CollectionChanged?.Invoke(this, e);
			}
		}

		protected void OnPropertyChanged(TItem sender, PropertyChangedEventArgs e)
		{
			if(AllowNotifications)
			{
				PropertyChanged?.Invoke(sender, e);
			}
		}

		protected override void ClearItems()
		{	
			if(Count > 0)
			{
				// Handlers are detached while the items are still present, before the base empties
				// the collection.
				foreach(TItem loItem in this)
				{
					if(HasTypedPropertyChanged)
					{
						((ITypedNotifyPropertyChanged<TItem>)loItem).PropertyChanged -= TypedItemChangedHandler;
					}
					else if(HasPropertyChanged)
					{
						((INotifyPropertyChanged)loItem).PropertyChanged -= ItemChangedHandler;
					}
				}

				base.ClearItems();

				this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
			}
		}

		protected override void InsertItem(int index, TItem item)
		{
			if(HasTypedPropertyChanged)
			{
				((ITypedNotifyPropertyChanged<TItem>)item).PropertyChanged += TypedItemChangedHandler;
			}
			else if(HasPropertyChanged)
			{
				((INotifyPropertyChanged)item).PropertyChanged += ItemChangedHandler;
			}

			base.InsertItem(index, item);

			OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, item));
		}

		protected override void SetItem(int index, TItem item)
		{
			// Captured before base.SetItem overwrites the slot, so it can be unsubscribed and
			// reported as the old item.
			TItem loOldItem = this[index];

			base.SetItem(index, item);

			if(HasTypedPropertyChanged)
			{
				((ITypedNotifyPropertyChanged<TItem>)loOldItem).PropertyChanged -= TypedItemChangedHandler;
				((ITypedNotifyPropertyChanged<TItem>)item).PropertyChanged += TypedItemChangedHandler;
			}
			else if(HasPropertyChanged)
			{
				((INotifyPropertyChanged)loOldItem).PropertyChanged -= ItemChangedHandler;
				((INotifyPropertyChanged)item).PropertyChanged += ItemChangedHandler;
			}

			OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, item, loOldItem, index));
		}

		protected override void RemoveItem(int index)
		{
			TItem loItem = this[index];

			if(HasTypedPropertyChanged)
			{
				((ITypedNotifyPropertyChanged<TItem>)loItem).PropertyChanged -= TypedItemChangedHandler;
			}
			else if(HasPropertyChanged)
			{
				((INotifyPropertyChanged)loItem).PropertyChanged -= ItemChangedHandler;
			}

			base.RemoveItem(index);

			OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, loItem));
		}

		/// <summary>
		/// Removes each listed key with notifications muted, then raises one Remove event for the
		/// whole batch, and returns true if any key was found; keys {a, x} with only a present
		/// return true and report [a].
		/// </summary>
		public bool Remove(TKey[] aoKeys)
		{
			bool loRemoved = false;

			// Restoring the caller's setting keeps an outer muted section muted.
			bool loAllowNotifications = AllowNotifications;

			AllowNotifications = false;

			TItem loItem;

			List<TItem> loRemovedItems = new List<TItem>(aoKeys.Length);

			foreach(TKey loKey in aoKeys)
			{
				if(TryGetValue(loKey, out loItem))
				{
					// Goes through RemoveItem, which detaches the handler but raises nothing while
					// muted.
					if(Remove(loKey))
					{
						loRemoved = true;
						loRemovedItems.Add(loItem);
					}
				}
			}

			AllowNotifications = loAllowNotifications;
			
			// Raised with an empty list when no key matched, and silent if notifications were
			// already off before the call.
			OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, loRemovedItems));

			return loRemoved;
		}

		public bool TryGetValue(TKey aoKey, out TItem value)
		{
			if(Contains(aoKey))
			{
				value = this[aoKey];
				return true;
			}

			value = default;
			return false;
		}

		private void ItemChangedHandler(object sender, PropertyChangedEventArgs e)
		{
			// as gives null when the sender is not a TItem.
			OnPropertyChanged(sender as TItem, e);
		}

		private void TypedItemChangedHandler(TItem sender, PropertyChangedEventArgs e)
		{
			OnPropertyChanged(sender, e);
		}
	}
}
