/*
 * Tiled map provider that holds one map source under its UniqueId, uses a Mercator projection, and
 * caches tiles on disk through FileSystemCache2.
 */
using System;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Map;

namespace ZaldaTix.Wpf.Map;

public class CustomTiledProvider : TiledProvider
{
    public override ISpatialReference SpatialReference => new MercatorProjection();

    public CustomTiledProvider(TiledMapSource source)
    {
        MapSources.Add(source.UniqueId, source);
        var folderPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
        if (!string.IsNullOrEmpty(folderPath))
        {
            folderPath += "\\";
        }

        // Tiles are cached in a "RalteDex" folder under local application data; when that path is
        // empty the folder name alone is used.
        CacheStorage = new FileSystemCache2(folderPath + "RalteDex");
        IsTileCachingEnabled = true;
    }
}
