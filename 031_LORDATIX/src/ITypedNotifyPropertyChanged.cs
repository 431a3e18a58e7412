/*
 * Property-change event with a typed sender, which the keyed collection prefers over
 * INotifyPropertyChanged.
 */
using System.ComponentModel;

namespace LORDATIX
{
	public interface ITypedNotifyPropertyChanged<TItem>
	{
		event GenericEventHandler<TItem, PropertyChangedEventArgs> PropertyChanged;
	}
}
