/*
 * Observable holder for a map marker's Location, raising PropertyChanged whenever the location
 * changes.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using Telerik.Windows.Controls.Map;

namespace ZaldaTix.Clarity.Map
{
  public class FileMarkerViewModel : ObservableObject
  {
    private Location _location;

    public Location Location { get => _location; set => SetProperty(ref _location, value); }
  }
}
