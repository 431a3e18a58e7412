/*
 * Named map choice with a lookup key and one or more tiled providers.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Telerik.Windows.Controls.Map;

namespace ZaldaTix.Wpf.Map;

public class ProviderManager
{
    public string Key { get; }

    public string Name { get; }

    public ReadOnlyCollection<TiledProvider> Providers { get; }

    public ProviderManager(string name, string key, TiledProvider provider)
    {
        Name = name;
        Key = key;
        // The single-provider form wraps the provider in a one-element array.
        Providers = new ReadOnlyCollection<TiledProvider>(new TiledProvider[1] { provider });
    }

    public ProviderManager(string name, string key, IList<TiledProvider> providers)
    {
        Name = name;
        Key = key;
        // ReadOnlyCollection wraps the given list without copying it, so later changes to that
        // list show through.
        Providers = new ReadOnlyCollection<TiledProvider>(providers);
    }
}
