using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls.Map;

namespace ZaldaTix.Clarity.Map
{
  /// <summary>
  /// Interaction logic for MapView.xaml
  /// </summary>
  public partial class MapView : UserControl
  {
    /// <summary>
    /// Behaviour comes from bindings to MapViewModel.
    /// </summary>
    public MapView()
    {
      InitializeComponent();
    }
  }
}
