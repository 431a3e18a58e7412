/*
 * Map state for a view: one provider created at construction from the injected factory, an
 * observable centre location, and an observable collection of file markers. The collection starts
 * empty, and the view model itself never fills it.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using System.Collections.ObjectModel;
using Telerik.Windows.Controls.Map;

namespace ZaldaTix.Clarity.Map
{
  public class MapViewModel : ObservableObject
  {
    private Location _center;

    public ObservableCollection<FileMarkerViewModel> DisplayItems { get; }

    public Location Center { get => _center; set => SetProperty(ref _center, value); }

    public MapProviderBase Provider { get; }

    public MapViewModel(IMapProviderFactory mapProviderFactory)
    {
      // The factory is called once, so the provider stays fixed for this view model's lifetime.
      Provider = mapProviderFactory.Create();
      DisplayItems = new ObservableCollection<FileMarkerViewModel>();
    }
  }
}
