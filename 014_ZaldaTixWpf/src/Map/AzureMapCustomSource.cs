/*
 * Azure Maps tile source for the Telerik map: each tile request becomes a URI carrying the tileset
 * id, zoom level, tile x and y, and the subscription key.
 */
using System;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Map;

namespace ZaldaTix.Wpf.Map;

public class AzureMapCustomSource : TiledMapSource
{
    private readonly string _tileSet;
    private readonly string _subscriptionKey;

    public AzureMapCustomSource(string tileSet, int maxZoomLevel, string subscriptionKey)
        : base(1, maxZoomLevel, 256, 256)
    {
        _tileSet = tileSet;
        _subscriptionKey = subscriptionKey;
        // The tileset id is the key under which CustomTiledProvider registers this source.
        UniqueId = tileSet;
    }

    public override void Initialize()
    {
        // No setup is needed, so initialization is reported complete at once.
        RaiseInitializeCompleted();
    }

    protected override Uri GetTile(int tileLevel, int tilePositionX, int tilePositionY)
    {
        // Telerik's tile level is converted to the service's zoom level before the URI is built.
        int zoomLevel = ConvertTileToZoomLevel(tileLevel);
        return new Uri(
            $"https://atlas.microsoft.com/map/tile?api-version=2022-08-01&tilesetId={_tileSet}&zoom={zoomLevel}&x={tilePositionX}&y={tilePositionY}&subscription-key={_subscriptionKey}");
    }
}
