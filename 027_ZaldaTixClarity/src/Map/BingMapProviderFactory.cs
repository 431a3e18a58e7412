/*
 * Creates an aerial, on-demand Bing REST map provider using the key given at construction.
 */
using Telerik.Windows.Controls.Map;

namespace ZaldaTix.Clarity.Map
{
  internal sealed class BingMapProviderFactory : IMapProviderFactory
  {
    private string Key { get; }

    public BingMapProviderFactory(string key)
    {
      Key = key;
    }

    public MapProviderBase Create()
    {
      // The second argument, false, is passed to the provider unchanged.
      return new BingRestMapProvider(MapMode.AerialOnDemand, false, Key);
    }
  }
}
