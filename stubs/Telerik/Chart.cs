// Plain stand-in for the Telerik WPF chart (RadCartesianChart and the Telerik.Windows.Controls.ChartView
// namespace; see the README). It draws its line series as a polyline over two linear axes, with the
// axis titles and labels, zoomed by Zoom and moved by PanOffset; the behaviors are only kept.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using Telerik.Windows.Controls.ChartView;

namespace Telerik.Windows.Controls
{
    /// <summary>A chart of line series over a horizontal and a vertical linear axis.</summary>
    [ContentProperty("Series")]
    public class RadCartesianChart : Control
    {
        public static readonly DependencyProperty ZoomProperty = DependencyProperty.Register("Zoom", typeof(Size), typeof(RadCartesianChart), new FrameworkPropertyMetadata(new Size(1, 1), FrameworkPropertyMetadataOptions.AffectsRender | FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public static readonly DependencyProperty PanOffsetProperty = DependencyProperty.Register("PanOffset", typeof(Point), typeof(RadCartesianChart), new FrameworkPropertyMetadata(new Point(), FrameworkPropertyMetadataOptions.AffectsRender));
        private const double AxisMargin = 50;

        public RadCartesianChart()
        {
            Focusable = true;
            Background = Brushes.Transparent;
            Series.CollectionChanged += (s, e) => { foreach (LineSeries series in Series) { series.Chart = this; Share(series); } InvalidateVisual(); };
        }

        /// <summary>Series and axes take the chart's DataContext, so their bindings read the chart's data.</summary>
        private void Share(FrameworkContentElement element)
        {
            if (element != null) element.SetBinding(FrameworkContentElement.DataContextProperty, new System.Windows.Data.Binding(nameof(DataContext)) { Source = this });
        }

        public Size Zoom { get => (Size)GetValue(ZoomProperty); set => SetValue(ZoomProperty, value); }
        public Point PanOffset { get => (Point)GetValue(PanOffsetProperty); set => SetValue(PanOffsetProperty, value); }
        public ChartBehaviorCollection Behaviors { get; } = new ChartBehaviorCollection();
        public LinearAxis HorizontalAxis { get => _horizontalAxis; set { _horizontalAxis = value; Share(value); } }
        public LinearAxis VerticalAxis { get => _verticalAxis; set { _verticalAxis = value; Share(value); } }
        private LinearAxis _horizontalAxis, _verticalAxis;
        public ObservableCollection<LineSeries> Series { get; } = new ObservableCollection<LineSeries>();

        protected override void OnRender(DrawingContext dc)
        {
            base.OnRender(dc);
            dc.DrawRectangle(Background, null, new Rect(RenderSize));
            var points = Series.SelectMany(s => s.GetPoints()).ToList();
            var plot = new Rect(AxisMargin, 10, Math.Max(1, ActualWidth - AxisMargin - 10), Math.Max(1, ActualHeight - AxisMargin - 10));
            var pen = new Pen(Foreground ?? Brushes.Black, 1);
            dc.DrawRectangle(null, pen, plot);
            if (points.Count == 0) return;
            double zoomX = Math.Max(1, Zoom.Width), zoomY = Math.Max(1, Zoom.Height);
            // The visible range: the data's range shrunk by the zoom and moved by the pan offset (in pixels).
            var (x0, x1) = Visible(points.Min(p => p.X), points.Max(p => p.X), zoomX, -PanOffset.X / plot.Width);
            var (y0, y1) = Visible(points.Min(p => p.Y), points.Max(p => p.Y), zoomY, PanOffset.Y / plot.Height);
            Point ToScreen(Point p) => new Point(plot.Left + (p.X - x0) / (x1 - x0) * plot.Width, plot.Bottom - (p.Y - y0) / (y1 - y0) * plot.Height);
            dc.PushClip(new RectangleGeometry(plot));
            foreach (var series in Series)
            {
                var screen = series.GetPoints().Select(ToScreen).ToList();
                var linePen = new Pen(Brushes.SteelBlue, 1);
                for (int i = 1; i < screen.Count; i++) dc.DrawLine(linePen, screen[i - 1], screen[i]);
            }
            dc.Pop();
            HorizontalAxis?.Draw(this, dc, pen, x0, x1, plot, true);
            VerticalAxis?.Draw(this, dc, pen, y0, y1, plot, false);
        }

        private static (double, double) Visible(double min, double max, double zoom, double panFraction)
        {
            if (max <= min) { min -= 0.5; max += 0.5; }
            double width = (max - min) / zoom, start = min + panFraction * width;
            return (start, start + width);
        }
    }
}

namespace Telerik.Windows.Controls.ChartView
{
    /// <summary>Keys and mouse buttons held together for a chart gesture.</summary>
    public class ChartKeyCombination
    {
        public Collection<Key> Keys { get; } = new Collection<Key>();
        public Collection<MouseButton> MouseButtons { get; } = new Collection<MouseButton>();
    }

    public abstract class ChartBehavior : FrameworkContentElement { }
    public class ChartBehaviorCollection : Collection<ChartBehavior> { }

    /// <summary>Which gestures zoom and pan the chart; this stand-in only keeps them, the chart zooms by Zoom and pans by PanOffset.</summary>
    public class ChartPanAndZoomBehavior : ChartBehavior
    {
        public Collection<ChartKeyCombination> DragToZoomKeyCombinations { get; } = new Collection<ChartKeyCombination>();
    }

    /// <summary>A linear axis: a title and labels at a round step, written with LabelFormat.</summary>
    public class LinearAxis : FrameworkContentElement
    {
        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register("Title", typeof(string), typeof(LinearAxis), new PropertyMetadata(null));
        private double _actualMajorStep;

        public string Title { get => (string)GetValue(TitleProperty); set => SetValue(TitleProperty, value); }
        public string LabelFormat { get; set; }
        public double ActualMajorStep => _actualMajorStep;
        public event EventHandler ActualMajorStepChanged;

        internal void Draw(Control chart, DrawingContext dc, Pen pen, double from, double to, Rect plot, bool horizontal)
        {
            // About five labels: the step is 1, 2 or 5 times a power of ten.
            double raw = (to - from) / 5, power = Math.Pow(10, Math.Floor(Math.Log10(raw))), step = raw / power < 2 ? power : raw / power < 5 ? 2 * power : 5 * power;
            if (step != _actualMajorStep) { _actualMajorStep = step; ActualMajorStepChanged?.Invoke(this, EventArgs.Empty); }
            var typeface = new Typeface(chart.FontFamily, FontStyles.Normal, FontWeights.Normal, FontStretches.Normal);
            double dpi = VisualTreeHelper.GetDpi(chart).PixelsPerDip;
            FormattedText Text(string s) => new FormattedText(s, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, typeface, 11, chart.Foreground ?? Brushes.Black, dpi);
            for (double v = Math.Ceiling(from / step) * step; v <= to; v += step)
            {
                var label = Text(v.ToString(string.IsNullOrEmpty(LabelFormat) ? "g" : LabelFormat, CultureInfo.CurrentCulture));
                double at = horizontal ? plot.Left + (v - from) / (to - from) * plot.Width : plot.Bottom - (v - from) / (to - from) * plot.Height;
                if (horizontal) { dc.DrawLine(pen, new Point(at, plot.Bottom), new Point(at, plot.Bottom + 4)); dc.DrawText(label, new Point(at - label.Width / 2, plot.Bottom + 5)); }
                else { dc.DrawLine(pen, new Point(plot.Left - 4, at), new Point(plot.Left, at)); dc.DrawText(label, new Point(plot.Left - 6 - label.Width, at - label.Height / 2)); }
            }
            if (string.IsNullOrEmpty(Title)) return;
            var title = Text(Title);
            if (horizontal) dc.DrawText(title, new Point(plot.Left + (plot.Width - title.Width) / 2, plot.Bottom + 22));
            else dc.DrawText(title, new Point(2, Math.Max(0, plot.Top - 2)));
        }
    }

    /// <summary>Names the property of an item that gives a point's value.</summary>
    public class PropertyNameDataPointBinding
    {
        public PropertyNameDataPointBinding() { }
        public PropertyNameDataPointBinding(string propertyName) { PropertyName = propertyName; }
        public string PropertyName { get; set; }

        internal double GetValue(object item) => Convert.ToDouble(item.GetType().GetProperty(PropertyName).GetValue(item), CultureInfo.InvariantCulture);
    }

    /// <summary>Points joined by lines, read from ItemsSource through the two value bindings.</summary>
    public class LineSeries : FrameworkContentElement
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register("ItemsSource", typeof(IEnumerable), typeof(LineSeries), new PropertyMetadata(null, (d, e) => ((LineSeries)d).Chart?.InvalidateVisual()));

        public IEnumerable ItemsSource { get => (IEnumerable)GetValue(ItemsSourceProperty); set => SetValue(ItemsSourceProperty, value); }
        public PropertyNameDataPointBinding XValueBinding { get; set; }
        public PropertyNameDataPointBinding YValueBinding { get; set; }
        internal RadCartesianChart Chart { get; set; }

        internal IEnumerable<Point> GetPoints()
        {
            if (ItemsSource == null || XValueBinding == null || YValueBinding == null) yield break;
            foreach (var item in ItemsSource) yield return new Point(XValueBinding.GetValue(item), YValueBinding.GetValue(item));
        }
    }

    public class ScatterLineSeries : LineSeries { }
}
