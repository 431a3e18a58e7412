using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using Telerik.Windows.Media.Imaging.Tools;

namespace ZaldaTix.Clarity.Imaging
{
    /// <summary>
    /// Image editor tool that draws a polyline through the points the user clicks, in image pixels.
    /// </summary>
    public class RulerTool : ITool
    {
        private readonly Polyline _line = new() { Stroke = Brushes.Yellow, StrokeLineJoin = PenLineJoin.Round };
        private Canvas? _canvas;
        private double _scaleFactor = 1;

        public ObservableCollection<Point> Points { get; } = new();

        /// <summary>
        /// The editor's zoom; the line keeps the same width on screen at any zoom.
        /// </summary>
        public double ScaleFactor
        {
            get => _scaleFactor;
            set
            {
                _scaleFactor = value;
                _line.StrokeThickness = value > 0 ? 2 / value : 2;
            }
        }

        public RulerTool()
        {
            ScaleFactor = 1;
            Points.CollectionChanged += (s, e) => _line.Points = new PointCollection(Points);
        }

        public void AttachUI(ToolInitInfo info)
        {
            _canvas = info.PreviewCanvas;
            _canvas.Children.Add(_line);
            _canvas.MouseLeftButtonDown += Canvas_MouseLeftButtonDown;
        }

        public void DetachUI()
        {
            if (_canvas is null)
            {
                return;
            }
            _canvas.MouseLeftButtonDown -= Canvas_MouseLeftButtonDown;
            _canvas.Children.Remove(_line);
            _canvas = null;
        }

        /// <summary>
        /// Empties the points, which clears the line.
        /// </summary>
        public void ResetSettings()
        {
            Points.Clear();
        }

        private void Canvas_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            Points.Add(e.GetPosition(_canvas));
            e.Handled = true;
        }
    }
}
