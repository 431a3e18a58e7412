using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using Telerik.Windows.Media.Imaging.Tools;

namespace ZaldaTix.Clarity.Imaging
{
    /// <summary>
    /// Image editor tool that shows the picked location as a cross of two lines (the longitudinal
    /// profile's column and the transverse profile's row) and reports where the user clicks, in
    /// image pixels.
    /// </summary>
    public class ProfileSelectorTool : ITool
    {
        // Long enough to cross any image; the canvas clips them to the picture.
        private const double LineLength = 1e6;

        private readonly Line _longitudinalLine;
        private readonly Line _transverseLine;
        private readonly double _thickness;
        private Canvas? _canvas;
        private double _scaleFactor = 1;

        public event EventHandler<Point>? LocationSelected;

        /// <summary>
        /// The editor's zoom; the lines keep the same width on screen at any zoom.
        /// </summary>
        public double ScaleFactor
        {
            get => _scaleFactor;
            set
            {
                _scaleFactor = value;
                double thickness = value > 0 ? _thickness / value : _thickness;
                _longitudinalLine.StrokeThickness = thickness;
                _transverseLine.StrokeThickness = thickness;
            }
        }

        public ProfileSelectorTool(Color color, double thickness)
        {
            var brush = new SolidColorBrush(color);
            _thickness = thickness;
            _longitudinalLine = new Line { Stroke = brush, Y1 = 0, Y2 = LineLength, Visibility = Visibility.Collapsed };
            _transverseLine = new Line { Stroke = brush, X1 = 0, X2 = LineLength, Visibility = Visibility.Collapsed };
            ScaleFactor = 1;
        }

        /// <summary>
        /// Moves the cross to the location, or hides it when there is none.
        /// </summary>
        public void SetLocation(Point? location)
        {
            var visibility = location is null ? Visibility.Collapsed : Visibility.Visible;
            _longitudinalLine.Visibility = visibility;
            _transverseLine.Visibility = visibility;
            if (location is Point point)
            {
                _longitudinalLine.X1 = _longitudinalLine.X2 = point.X;
                _transverseLine.Y1 = _transverseLine.Y2 = point.Y;
            }
        }

        public void AttachUI(ToolInitInfo info)
        {
            _canvas = info.PreviewCanvas;
            _canvas.Children.Add(_longitudinalLine);
            _canvas.Children.Add(_transverseLine);
            _canvas.MouseLeftButtonDown += Canvas_MouseLeftButtonDown;
        }

        public void DetachUI()
        {
            if (_canvas is null)
            {
                return;
            }
            _canvas.MouseLeftButtonDown -= Canvas_MouseLeftButtonDown;
            _canvas.Children.Remove(_longitudinalLine);
            _canvas.Children.Remove(_transverseLine);
            _canvas = null;
        }

        /// <summary>
        /// The location belongs to the profiles' scales, so there is nothing of the tool's own to reset.
        /// </summary>
        public void ResetSettings()
        {
        }

        private void Canvas_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            LocationSelected?.Invoke(this, e.GetPosition(_canvas));
            e.Handled = true;
        }
    }
}
