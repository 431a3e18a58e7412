/*
 * Builds the set of map choices backed by Azure Maps tile sources, keyed for lookup by each
 * manager's Key. Every manager gets its own sources and providers, and all sources share the one
 * subscription key given to the builder.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Telerik.Windows.Controls.Map;

namespace ZaldaTix.Wpf.Map;

/// <summary>
/// Adding a second manager with the same Key throws, as with any KeyedCollection.
/// </summary>
public class ProviderManagerCollection : KeyedCollection<string, ProviderManager>
{
    protected override string GetKeyForItem(ProviderManager item)
    {
        return item.Key;
    }
}

public class ProviderManagerCollectionBuilder
{
    private readonly string _azureMapsKey;

    public ProviderManagerCollectionBuilder(string azureMapsKey)
    {
        _azureMapsKey = azureMapsKey;
    }

    public ProviderManagerCollection Build()
    {
        var managers = new ProviderManagerCollection();

        // Road and dark-grey tilesets go up to zoom 22, imagery only to 19.
        TiledMapSource source = new AzureMapCustomSource("microsoft.base.road", 22, _azureMapsKey);
        TiledProvider provider = new CustomTiledProvider(source);
        managers.Add(new ProviderManager("Road", "AzureBaseRoad", provider));

        source = new AzureMapCustomSource("microsoft.base.darkgrey", 22, _azureMapsKey);
        provider = new CustomTiledProvider(source);
        managers.Add(new ProviderManager("Road - Dark", "AzureBaseDarkGrey", provider));

        source = new AzureMapCustomSource("microsoft.imagery", 19, _azureMapsKey);
        provider = new CustomTiledProvider(source);
        managers.Add(new ProviderManager("Aerial", "AzureAerial", provider));

        // Layered choices list the imagery provider first, then an overlay provider from a
        // separate tileset.
        List<TiledProvider> providers = new List<TiledProvider>();
        source = new AzureMapCustomSource("microsoft.imagery", 19, _azureMapsKey);
        providers.Add(new CustomTiledProvider(source));
        source = new AzureMapCustomSource("microsoft.base.labels.road", 22, _azureMapsKey);
        providers.Add(new CustomTiledProvider(source));
        managers.Add(new ProviderManager("Aerial with labels", "AzureImageryBaseLabelsRoad", providers));

        providers = new List<TiledProvider>();
        source = new AzureMapCustomSource("microsoft.imagery", 19, _azureMapsKey);
        providers.Add(new CustomTiledProvider(source));
        source = new AzureMapCustomSource("microsoft.base.hybrid.road", 22, _azureMapsKey);
        // At 0.7 opacity the imagery stays visible under the hybrid road overlay.
        providers.Add(new CustomTiledProvider(source) { Opacity = 0.7 });
        managers.Add(new ProviderManager("Aerial with labels and roads", "AzureImageryBaseHybridRoad", providers));

        return managers;
    }
}
