// Plain stand-in for the Telerik WPF map (Telerik.Windows.Controls.RadMap and the
// Telerik.Windows.Controls.Map namespace; see the README). WPF does not run here, so it only holds
// what the project's code sets and reads: locations, layers, shapes, providers and tile sources.
// No tiles are fetched and nothing is drawn but the layer's own WPF children.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Telerik.Windows.Controls.Map;

namespace Telerik.Windows.Controls
{
    /// <summary>A map: centre, zoom level, providers and layers. It draws no tiles.</summary>
    [System.Windows.Markup.ContentProperty("Items")]
    public class RadMap : Control, IDisposable
    {
        public static readonly DependencyProperty CenterProperty = DependencyProperty.Register("Center", typeof(Location), typeof(RadMap), new PropertyMetadata(Location.Empty));
        public static readonly DependencyProperty ProviderProperty = DependencyProperty.Register("Provider", typeof(MapProviderBase), typeof(RadMap), new PropertyMetadata(null));
        private int _zoomLevel = 1;

        public RadMap()
        {
            Items = new ObservableCollection<object>();
            Providers = new ObservableCollection<MapProviderBase>();
            Focusable = true;
        }

        public event EventHandler ZoomChanged;
        public event RoutedEventHandler PanningFinished;
        public event EventHandler<MapMouseRoutedEventArgs> MapMouseClick;

        public ObservableCollection<object> Items { get; }
        public ObservableCollection<MapProviderBase> Providers { get; }
        public int MinZoomLevel { get; set; } = 1;
        public int MaxZoomLevel { get; set; } = 20;
        public DistanceUnit DistanceUnit { get; set; }
        public bool Metric { get => DistanceUnit == DistanceUnit.Kilometer; set => DistanceUnit = value ? DistanceUnit.Kilometer : DistanceUnit.Mile; }
        public MouseBehavior MouseClickMode { get; set; }
        public MouseBehavior MouseDoubleClickMode { get; set; }
        public bool UseSpringAnimations { get; set; }
        public Visibility CommandBarVisibility { get; set; }
        public Visibility NavigationVisibility { get; set; }
        public Visibility ZoomBarPresetsVisibility { get; set; }
        public Visibility ZoomBarVisibility { get; set; }
        public Visibility MouseLocationIndicatorVisibility { get; set; }
        public Visibility MiniMapExpanderVisibility { get; set; }

        public int ZoomLevel
        {
            get => _zoomLevel;
            set
            {
                int v = Math.Max(MinZoomLevel, Math.Min(MaxZoomLevel, value));
                if (v == _zoomLevel) return;
                _zoomLevel = v;
                ZoomChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public Location Center
        {
            get => (Location)GetValue(CenterProperty);
            set => SetValue(CenterProperty, value);
        }

        /// <summary>The provider of the map's tiles.</summary>
        public MapProviderBase Provider
        {
            get => (MapProviderBase)GetValue(ProviderProperty);
            set => SetValue(ProviderProperty, value);
        }

        /// <summary>The area shown, from the centre, the zoom level and the control's size (Web Mercator, 256-pixel tiles).</summary>
        public LocationRect LocationRect
        {
            get
            {
                double w = double.IsNaN(ActualWidth) || ActualWidth <= 0 ? 256 : ActualWidth, h = double.IsNaN(ActualHeight) || ActualHeight <= 0 ? 256 : ActualHeight;
                var nw = MercatorProjection.FromPixel(this, new Point(0, 0));
                var se = MercatorProjection.FromPixel(this, new Point(w, h));
                return new LocationRect(nw, se);
            }
        }

        /// <summary>Writes the control as it is drawn now to the stream with the encoder.</summary>
        public void ExportToImage(Stream stream, BitmapEncoder encoder)
        {
            int w = Math.Max(1, (int)Math.Ceiling(ActualWidth)), h = Math.Max(1, (int)Math.Ceiling(ActualHeight));
            var bitmap = new RenderTargetBitmap(w, h, 96, 96, PixelFormats.Pbgra32);
            bitmap.Render(this);
            encoder.Frames.Add(BitmapFrame.Create(bitmap));
            encoder.Save(stream);
        }

        public void Dispose()
        {
            Items.Clear();
            Providers.Clear();
        }
    }
}

namespace Telerik.Windows.Controls.Map
{
    public enum DistanceUnit { Kilometer, Mile }
    public enum MouseBehavior { None, Center, ZoomToPoint, ZoomToSelection, Drag, Select }
    public enum HotSpotUnit { Pixels, Fraction, InsetPixels }
    public enum MapMode { AerialOnDemand }

    /// <summary>A point on the earth, in degrees.</summary>
    public struct Location : IEquatable<Location>
    {
        private readonly bool _set;
        public Location(double latitude, double longitude) { Latitude = latitude; Longitude = longitude; _set = true; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public static Location Empty => new Location();
        public bool IsEmpty => !_set;

        /// <summary>The location under a point of the map control.</summary>
        public static Location GetCoordinates(RadMap map, Point point) => MercatorProjection.FromPixel(map, point);

        public bool Equals(Location other) => _set == other._set && Latitude == other.Latitude && Longitude == other.Longitude;
        public override bool Equals(object obj) => obj is Location l && Equals(l);
        public override int GetHashCode() => Latitude.GetHashCode() ^ Longitude.GetHashCode();
        public static bool operator ==(Location a, Location b) => a.Equals(b);
        public static bool operator !=(Location a, Location b) => !a.Equals(b);
        public override string ToString() => IsEmpty ? "Empty" : string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0},{1}", Latitude, Longitude);
    }

    public class LocationCollection : ObservableCollection<Location> { }

    /// <summary>A rectangle of locations given by its north-west and south-east corners.</summary>
    public struct LocationRect
    {
        public LocationRect(Location northwest, Location southeast) { Northwest = northwest; Southeast = southeast; }
        internal Location Northwest { get; }
        internal Location Southeast { get; }
        public Location Northeast => new Location(Northwest.Latitude, Southeast.Longitude);
        public Location Southwest => new Location(Southeast.Latitude, Northwest.Longitude);
    }

    public interface ISpatialReference { }

    /// <summary>Web Mercator: locations to and from logical (0..1) coordinates.</summary>
    public class MercatorProjection : ISpatialReference
    {
        private const double MaxLatitude = 85.05112878;

        internal Point GeographicToLogical(Location location)
        {
            double lat = Math.Max(-MaxLatitude, Math.Min(MaxLatitude, location.Latitude)) * Math.PI / 180;
            double x = (location.Longitude + 180) / 360;
            double y = 0.5 - Math.Log((1 + Math.Sin(lat)) / (1 - Math.Sin(lat))) / (4 * Math.PI);
            return new Point(x, y);
        }

        internal Location LogicalToGeographic(Point logical)
        {
            double lon = logical.X * 360 - 180;
            double n = Math.PI - 2 * Math.PI * logical.Y;
            double lat = 180 / Math.PI * Math.Atan(Math.Sinh(n));
            return new Location(lat, lon);
        }

        /// <summary>The location under a pixel of the map, for its centre and zoom level.</summary>
        internal static Location FromPixel(RadMap map, Point pixel)
        {
            var projection = new MercatorProjection();
            double worldSize = 256 * Math.Pow(2, map.ZoomLevel);
            var center = projection.GeographicToLogical(map.Center.IsEmpty ? new Location(0, 0) : map.Center);
            double w = double.IsNaN(map.ActualWidth) || map.ActualWidth <= 0 ? 256 : map.ActualWidth, h = double.IsNaN(map.ActualHeight) || map.ActualHeight <= 0 ? 256 : map.ActualHeight;
            var logical = new Point(center.X + (pixel.X - w / 2) / worldSize, center.Y + (pixel.Y - h / 2) / worldSize);
            return projection.LogicalToGeographic(logical);
        }
    }

    public class HotSpot
    {
        public double X { get; set; }
        public double Y { get; set; }
        public HotSpotUnit XUnits { get; set; }
        public HotSpotUnit YUnits { get; set; }
    }

    /// <summary>Where an element sits on a map layer.</summary>
    public static class MapLayer
    {
        public static readonly DependencyProperty LocationProperty = DependencyProperty.RegisterAttached("Location", typeof(Location), typeof(MapLayer), new PropertyMetadata(Location.Empty));
        private static readonly DependencyProperty HotSpotProperty = DependencyProperty.RegisterAttached("HotSpot", typeof(HotSpot), typeof(MapLayer), new PropertyMetadata(null));
        public static void SetLocation(DependencyObject element, Location location) => element.SetValue(LocationProperty, location);
        public static Location GetLocation(DependencyObject element) => (Location)element.GetValue(LocationProperty);
        public static void SetHotSpot(DependencyObject element, HotSpot hotSpot) => element.SetValue(HotSpotProperty, hotSpot);
    }

    /// <summary>A pin with an image or text, placed by MapLayer.SetLocation.</summary>
    public class MapPinPoint : Control
    {
        public ImageSource ImageSource { get; set; }
        public string Text { get; set; }
        public Location Location { get => MapLayer.GetLocation(this); set => MapLayer.SetLocation(this, value); }
    }

    /// <summary>Named values that a shape carries, of the types registered in its property set.</summary>
    public class ExtendedPropertySet
    {
        private readonly Dictionary<string, (string DisplayName, Type Type, object Default)> _properties = new Dictionary<string, (string, Type, object)>();
        public void RegisterProperty(string name, string displayName, Type type, object defaultValue) => _properties[name] = (displayName, type, defaultValue);
        internal bool TryGet(string name, out (string DisplayName, Type Type, object Default) property) => _properties.TryGetValue(name, out property);
    }

    public class ExtendedData
    {
        private readonly Dictionary<string, object> _values = new Dictionary<string, object>();
        public ExtendedData(ExtendedPropertySet propertySet) { PropertySet = propertySet; }
        private ExtendedPropertySet PropertySet { get; }
        public bool HasValue(string name) => _values.ContainsKey(name);
        public object GetValue(string name) => _values.TryGetValue(name, out var v) ? v : PropertySet.TryGet(name, out var p) ? p.Default : null;
        public void SetValue(string name, object value)
        {
            if (!PropertySet.TryGet(name, out var p)) throw new ArgumentException("Property is not registered: " + name, nameof(name));
            _values[name] = value == null || p.Type.IsInstanceOfType(value) ? value : Convert.ChangeType(value, p.Type, System.Globalization.CultureInfo.InvariantCulture);
        }
    }

    /// <summary>How a shape is stroked and filled.</summary>
    public class MapShapeFill
    {
        public Brush Fill { get; set; }
        public Brush Stroke { get; set; }
        public double StrokeThickness { get; set; } = 1;
        public PenLineCap StrokeStartLineCap { get; set; }
        public PenLineCap StrokeEndLineCap { get; set; }
    }

    /// <summary>A shape given by locations, shown on a visualization layer.</summary>
    public abstract class MapShapeData : System.ComponentModel.ISupportInitialize
    {
        public MapShapeFill ShapeFill { get; set; }
        public string ToolTipFormat { get; set; }
        public DataTemplate ToolTipTemplate { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
        public ExtendedData ExtendedData { get; set; }
        public object Tag { get; set; }
        public int ZIndex { get; set; }
        /// <summary>The element that shows the shape on its layer, made when the layer first reports it.</summary>
        internal ContentPresenter Visualization;
    }

    public class PolylineData : MapShapeData
    {
        public LocationCollection Points { get; set; } = new LocationCollection();
    }

    public class LineData : MapShapeData
    {
        public Location Point1 { get; set; }
        public Location Point2 { get; set; }
    }

    public class MapShapeOperationEventArgs : EventArgs
    {
        public MapShapeOperationEventArgs(MapShapeData data) { Data = data; }
        public MapShapeData Data { get; }
        public FrameworkElement Visualization { get; set; }
    }

    public class MapMouseRoutedEventArgs : RoutedEventArgs
    {
        public MapMouseRoutedEventArgs(Location location) { Location = location; }
        public Location Location { get; }
    }

    /// <summary>A layer of pins and shapes; it reports shapes as they are added and removed.</summary>
    public class VisualizationLayer : Control
    {
        public VisualizationLayer()
        {
            Items.CollectionChanged += (s, e) =>
            {
                if (e.OldItems != null) foreach (var o in e.OldItems) if (o is MapShapeData d) MapShapeVisualizationRemoved?.Invoke(this, Operation(d));
                if (e.NewItems != null) foreach (var o in e.NewItems) if (o is MapShapeData d) MapShapeVisualizationCreated?.Invoke(this, Operation(d));
            };
        }

        // Each shape is shown by one element whose Content is the shape; its removal reports the same element.
        private static MapShapeOperationEventArgs Operation(MapShapeData d) => new MapShapeOperationEventArgs(d) { Visualization = d.Visualization ?? (d.Visualization = new ContentPresenter { Content = d }) };

        public event EventHandler<MapShapeOperationEventArgs> MapShapeVisualizationCreated;
        public event EventHandler<MapShapeOperationEventArgs> MapShapeVisualizationRemoved;

        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register("ItemsSource", typeof(System.Collections.IEnumerable), typeof(VisualizationLayer), new PropertyMetadata(null));

        public ObservableCollection<object> Items { get; } = new ObservableCollection<object>();
        /// <summary>The items the layer shows, given by a binding in place of Items.</summary>
        public System.Collections.IEnumerable ItemsSource { get => (System.Collections.IEnumerable)GetValue(ItemsSourceProperty); set => SetValue(ItemsSourceProperty, value); }
        /// <summary>How each item of ItemsSource is shown; MapLayer.Location in it places the item.</summary>
        public DataTemplate ItemTemplate { get; set; }
        public bool RenderWhileMotion { get; set; } = true;
        public bool UseBitmapCache { get; set; } = true;
        public MapShapeFill ShapeFill { get; set; }
    }

    /// <summary>The source of map tiles for one tile set.</summary>
    public abstract class TiledMapSource
    {
        protected TiledMapSource(int minZoomLevel, int maxZoomLevel, int tileWidth, int tileHeight)
        {
            MinZoomLevel = minZoomLevel; MaxZoomLevel = maxZoomLevel;
        }

        public string UniqueId { get; set; } = "";
        public int MinZoomLevel { get; }
        public int MaxZoomLevel { get; }
        public double Opacity { get; set; } = 1;

        public abstract void Initialize();
        protected abstract Uri GetTile(int tileLevel, int tilePositionX, int tilePositionY);

        internal bool Initialized { get; private set; }

        protected void RaiseInitializeCompleted()
        {
            Initialized = true;
        }

        /// <summary>The zoom number of a tile level; this stand-in numbers both alike.</summary>
        protected int ConvertTileToZoomLevel(int tileLevel) => tileLevel;
    }

    public abstract class MapProviderBase
    {
        public double Opacity { get; set; } = 1;
        public abstract ISpatialReference SpatialReference { get; }
        public IEnumerable<string> SupportedSources => MapSources.Keys.ToList();
        internal Dictionary<string, TiledMapSource> MapSources { get; } = new Dictionary<string, TiledMapSource>();
    }

    /// <summary>A provider of tiles from its sources, with an optional tile cache.</summary>
    public abstract class TiledProvider : MapProviderBase
    {
        public new Dictionary<string, TiledMapSource> MapSources => base.MapSources;
        public ICacheStorage CacheStorage { get; set; }
        public bool IsTileCachingEnabled { get; set; }
    }

    /// <summary>Aerial tiles from a web map service, asked for with a key; this stand-in fetches none.</summary>
    public class BingRestMapProvider : TiledProvider
    {
        public BingRestMapProvider(MapMode mode, bool labelVisible, string applicationId)
        {
        }

        public override ISpatialReference SpatialReference { get; } = new MercatorProjection();
    }

    public interface ICacheStorage
    {
        void Save(string fileName, DateTime expirationDate, byte[] tile);
        void Load(string fileName, Action<byte[]> callback);
    }

    /// <summary>Keeps tiles as files in a folder.</summary>
    public class FileSystemCache : ICacheStorage
    {
        public FileSystemCache() : this(Path.Combine(Path.GetTempPath(), "TileCache")) { }
        public FileSystemCache(string cachePath) { CachePath = cachePath; }
        private string CachePath { get; }

        protected virtual Stream OpenCacheStream(string fileName) => File.OpenRead(Path.Combine(CachePath, fileName));

        public void Save(string fileName, DateTime expirationDate, byte[] tile)
        {
            Directory.CreateDirectory(CachePath);
            File.WriteAllBytes(Path.Combine(CachePath, fileName), tile);
        }

        public void Load(string fileName, Action<byte[]> callback)
        {
            if (!File.Exists(Path.Combine(CachePath, fileName))) { callback(null); return; }
            using (var stream = OpenCacheStream(fileName))
            using (var memory = new MemoryStream())
            {
                stream.CopyTo(memory);
                callback(memory.Length == 0 ? null : memory.ToArray());
            }
        }
    }

    /// <summary>Which scheme the map's web requests use.</summary>
    public static class ProtocolHelper
    {
        public static bool UseHttpsScheme { get; set; }
        public static string Scheme => UseHttpsScheme ? "https" : "http";
    }
}

