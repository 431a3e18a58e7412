/*
 * Extends ObservableCollection so each member's PropertyChanged is passed on as one typed
 * ItemPropertyChanged event. Every path that adds an item subscribes the handler, and every path
 * that drops an item unsubscribes it first, so an item that leaves stops reporting through the
 * collection.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace LORDATIX.Collections
{
	public class ObservableItemCollection<T> : ObservableCollection<T> where T : INotifyPropertyChanged
	{
		public event GenericEventHandler<T, PropertyChangedEventArgs> ItemPropertyChanged;

		public ObservableItemCollection() : base()
		{ }

		public ObservableItemCollection(IList<T> aoItems)
			: base(aoItems)
		{ 
			// The base constructor fills the list without calling InsertItem, so the initial items
			// are subscribed here.
			foreach(T loItem in this)
			{
				loItem.PropertyChanged += OnItemPropertyChanged;
			}
		}

		protected override void InsertItem(int index, T item)
		{
			item.PropertyChanged += OnItemPropertyChanged;
			base.InsertItem(index, item);
		}

		protected override void RemoveItem(int index)
		{
			this[index].PropertyChanged -= OnItemPropertyChanged;
			base.RemoveItem(index);
		}

		protected override void ClearItems()
		{
			foreach(T loItem in this)
			{
				loItem.PropertyChanged -= OnItemPropertyChanged;
			}
			base.ClearItems();
		}

		protected override void SetItem(int index, T item)
		{
			// The old item is read before base.SetItem overwrites the slot, so its handler can
			// still be detached.
			this[index].PropertyChanged -= OnItemPropertyChanged;
			item.PropertyChanged += OnItemPropertyChanged;
			base.SetItem(index, item);
		}

		private void OnItemPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			ItemPropertyChanged?.Invoke((T)sender, e);
		}
	}
}
