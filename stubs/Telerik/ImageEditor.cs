// Plain stand-in for the Telerik WPF image editor (RadImageEditor, RadBitmap and the image tool
// interfaces; see the README). It shows a bitmap at a zoom factor (0 fits it to the control), pans by
// dragging, and hands a tool an overlay canvas in image pixels to draw on and take clicks from.
// No image operation is applied.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Telerik.Windows.Imaging.Tools;
using Telerik.Windows.Media.Imaging;
using Telerik.Windows.Media.Imaging.Tools;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]
[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls.Map")]
[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls.ChartView")]

namespace Telerik.Windows.Media.Imaging
{
    /// <summary>A bitmap shown by the image editor.</summary>
    public class RadBitmap
    {
        public RadBitmap(BitmapSource source) { Bitmap = source; }
        public BitmapSource Bitmap { get; }
    }
}

namespace Telerik.Windows.Media.Imaging.Tools
{
    /// <summary>A tool run by the image editor: it attaches to the editor's overlay while it runs.</summary>
    public interface ITool
    {
        void AttachUI(ToolInitInfo info);
        void DetachUI();
        void ResetSettings();
    }

    /// <summary>What a tool gets when it starts: a canvas over the image, in image pixels.</summary>
    public class ToolInitInfo
    {
        public ToolInitInfo(Canvas previewCanvas) { PreviewCanvas = previewCanvas; }
        public Canvas PreviewCanvas { get; }
    }

    public class ToolCommittingEventArgs : CancelEventArgs
    {
    }
}

namespace Telerik.Windows.Imaging.Tools
{
    /// <summary>Shows a running tool's settings, with callbacks to apply or cancel it.</summary>
    public interface IToolSettingsContainer
    {
        void Hide();
        void Show(ITool tool, Action applyCallback, Action cancelCallback);
    }
}

namespace Telerik.Windows.Controls
{
    /// <summary>The look every Telerik control takes; this stand-in keeps the WPF default.</summary>
    public abstract class Theme { }
    public class Office2019Theme : Theme { }

    public static class StyleManager
    {
        public static Theme ApplicationTheme { get; set; }
    }

    public static class ChildrenOfTypeExtensions
    {
        /// <summary>Every element of type T below the element in the visual tree, depth first.</summary>
        public static IEnumerable<T> ChildrenOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            int count = VisualTreeHelper.GetChildrenCount(element);
            for (int i = 0; i < count; i++)
            {
                var child = VisualTreeHelper.GetChild(element, i);
                if (child is T match) yield return match;
                foreach (var grandChild in child.ChildrenOfType<T>()) yield return grandChild;
            }
        }
    }

    /// <summary>Shows a RadBitmap zoomed in a scroll viewer (template parts "ScrollViewer" and "ImageView") and runs one tool at a time.</summary>
    public class RadImageEditor : Control
    {
        public static readonly DependencyProperty ImageProperty = DependencyProperty.Register("Image", typeof(RadBitmap), typeof(RadImageEditor), new PropertyMetadata(null, (d, e) => ((RadImageEditor)d).UpdateImage()));
        public static readonly DependencyProperty ScaleFactorProperty = DependencyProperty.Register("ScaleFactor", typeof(double), typeof(RadImageEditor), new FrameworkPropertyMetadata(0d, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((RadImageEditor)d).UpdateScale()));
        public static readonly DependencyProperty IsPanningEnabledProperty = DependencyProperty.Register("IsPanningEnabled", typeof(bool), typeof(RadImageEditor), new PropertyMetadata(true));

        private const string TemplateXaml =
            "<ControlTemplate xmlns='http://schemas.microsoft.com/winfx/2006/xaml/presentation' xmlns:x='http://schemas.microsoft.com/winfx/2006/xaml'>" +
            "<ScrollViewer x:Name='ScrollViewer' HorizontalScrollBarVisibility='Auto' VerticalScrollBarVisibility='Auto' Focusable='False'>" +
            "<Grid x:Name='ImageView'><Grid x:Name='ImageGrid' HorizontalAlignment='Center' VerticalAlignment='Center'>" +
            "<Image x:Name='Image' Stretch='Fill' /><Canvas x:Name='ToolCanvas' Background='Transparent' ClipToBounds='True' />" +
            "</Grid></Grid></ScrollViewer></ControlTemplate>";

        private ScrollViewer _scrollViewer;
        private Grid _imageGrid;
        private Image _image;
        private Canvas _toolCanvas;
        private Point? _panStart;
        private double _actualScaleFactor = 1;

        public RadImageEditor()
        {
            Template = (ControlTemplate)XamlReader.Parse(TemplateXaml);
            Focusable = true;
        }

        public event EventHandler<ToolCommittingEventArgs> ToolCommitting;
        public event EventHandler ScaleFactorChanged;

        public RadBitmap Image { get => (RadBitmap)GetValue(ImageProperty); set => SetValue(ImageProperty, value); }
        /// <summary>The zoom asked for; 0 fits the image to the control.</summary>
        public double ScaleFactor { get => (double)GetValue(ScaleFactorProperty); set => SetValue(ScaleFactorProperty, value); }
        public bool IsPanningEnabled { get => (bool)GetValue(IsPanningEnabledProperty); set => SetValue(IsPanningEnabledProperty, value); }
        /// <summary>The zoom the image is shown at.</summary>
        public double ActualScaleFactor => _actualScaleFactor;
        public IToolSettingsContainer ToolSettingsContainer { get; set; }
        public ITool ExecutingTool { get; private set; }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            _scrollViewer = (ScrollViewer)GetTemplateChild("ScrollViewer");
            _imageGrid = (Grid)GetTemplateChild("ImageGrid");
            _image = (Image)GetTemplateChild("Image");
            _toolCanvas = (Canvas)GetTemplateChild("ToolCanvas");
            // A drag on the picture pans it while no tool runs.
            _imageGrid.MouseLeftButtonDown += (s, e) => { if (IsPanningEnabled && ExecutingTool == null) { _panStart = e.GetPosition(_scrollViewer); _imageGrid.CaptureMouse(); } };
            _imageGrid.MouseMove += ImageGrid_MouseMove;
            _imageGrid.MouseLeftButtonUp += (s, e) => { if (_panStart != null) { _panStart = null; _imageGrid.ReleaseMouseCapture(); } };
            SizeChanged += (s, e) => UpdateScale();
            UpdateImage();
        }

        private void ImageGrid_MouseMove(object sender, MouseEventArgs e)
        {
            if (_panStart == null) return;
            var position = e.GetPosition(_scrollViewer);
            _scrollViewer.ScrollToHorizontalOffset(_scrollViewer.HorizontalOffset - (position.X - _panStart.Value.X));
            _scrollViewer.ScrollToVerticalOffset(_scrollViewer.VerticalOffset - (position.Y - _panStart.Value.Y));
            _panStart = position;
        }

        private void UpdateImage()
        {
            if (_image == null) return;
            var bitmap = Image?.Bitmap;
            _image.Source = bitmap;
            // One unit of the image grid and its tool canvas is one image pixel.
            _imageGrid.Width = bitmap?.PixelWidth ?? 0;
            _imageGrid.Height = bitmap?.PixelHeight ?? 0;
            UpdateScale();
        }

        private void UpdateScale()
        {
            if (_imageGrid == null) return;
            double scale = ScaleFactor;
            var bitmap = Image?.Bitmap;
            if (scale <= 0)
            {
                scale = bitmap == null || ActualWidth <= 0 || ActualHeight <= 0 ? 1 : Math.Min(ActualWidth / bitmap.PixelWidth, ActualHeight / bitmap.PixelHeight);
            }
            _imageGrid.LayoutTransform = new ScaleTransform(scale, scale);
            if (scale != _actualScaleFactor)
            {
                _actualScaleFactor = scale;
                ScaleFactorChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>Starts a tool: it is shown in the settings container and attached to the overlay.</summary>
        public void ExecuteTool(ITool tool)
        {
            CancelExecuteTool();
            ExecutingTool = tool;
            ToolSettingsContainer?.Show(tool, CommitTool, CancelExecuteTool);
            if (_toolCanvas != null) tool.AttachUI(new ToolInitInfo(_toolCanvas));
        }

        /// <summary>Asks whether the running tool's result may be applied; this stand-in applies nothing.</summary>
        public void CommitTool()
        {
            if (ExecutingTool == null) return;
            var args = new ToolCommittingEventArgs();
            ToolCommitting?.Invoke(this, args);
            if (!args.Cancel) CancelExecuteTool();
        }

        public void CancelExecuteTool()
        {
            if (ExecutingTool == null) return;
            ExecutingTool.DetachUI();
            ExecutingTool = null;
            ToolSettingsContainer?.Hide();
        }

        public void ResetToolSettings()
        {
            ExecutingTool?.ResetSettings();
        }
    }
}
