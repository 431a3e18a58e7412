using System.ComponentModel;
using System.Windows;
using CommunityToolkit.Mvvm.ComponentModel;
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Imaging;
using ZaldaTix.Clarity.Model;
using Telerik.Windows.Media.Imaging.Tools;

namespace ZaldaTix.Clarity
{
    /// <summary>
    /// Picks the profile location on an image. The horizontal scale holds the column of the
    /// longitudinal profile and the vertical scale the row of the transverse profile, so a pick on
    /// one image moves the profiles and the cross on the other image, which share those scales.
    /// </summary>
    public partial class ProfileSelectorViewModel : ObservableObject, IImageToolViewModel
    {
        private Scale? _horizontalScale;
        private Scale? _verticalScale;
        private IImageData? _imageData;
        private Size _imageSize;
        private double _scaleFactor;

        public ITool Tool { get; }

        private ProfileSelectorTool ToolBacking { get; }

        [ObservableProperty]
        private DataFormatSpec? _dataFormat;

        public double ScaleFactor
        {
            get => _scaleFactor;
            set
            {
                if (SetProperty(ref _scaleFactor, value))
                {
                    ToolBacking.ScaleFactor = value;
                }
            }
        }

        public IImageData? ImageData
        {
            get => _imageData;
            set
            {
                if (SetProperty(ref _imageData, value))
                {
                    UpdateLocation();
                }
            }
        }

        /// <summary>
        /// The shown bitmap's size in pixels, which may differ from the data's size.
        /// </summary>
        public Size ImageSize
        {
            get => _imageSize;
            set
            {
                if (SetProperty(ref _imageSize, value))
                {
                    UpdateLocation();
                }
            }
        }

        public ProfileSelectorViewModel(ProfileSelectorTool tool)
        {
            Tool = tool;
            ToolBacking = tool;
            tool.LocationSelected += Tool_LocationSelected;
        }

        public void SetScales(Scale horizontal, Scale vertical)
        {
            if (_horizontalScale is not null)
            {
                _horizontalScale.PropertyChanged -= Scale_PropertyChanged;
            }
            if (_verticalScale is not null)
            {
                _verticalScale.PropertyChanged -= Scale_PropertyChanged;
            }
            _horizontalScale = horizontal;
            _verticalScale = vertical;
            _horizontalScale.PropertyChanged += Scale_PropertyChanged;
            _verticalScale.PropertyChanged += Scale_PropertyChanged;
            UpdateLocation();
        }

        private void Scale_PropertyChanged(object? sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(Scale.Length))
            {
                UpdateLocation();
            }
        }

        /// <summary>
        /// A click at a bitmap pixel sets the data column and row under it.
        /// </summary>
        private void Tool_LocationSelected(object? sender, Point point)
        {
            if (ImageData is null || ImageSize.Width == 0 || ImageSize.Height == 0)
            {
                return;
            }
            if (_horizontalScale is not null)
            {
                _horizontalScale.Length = (float)Math.Floor(point.X * ImageData.RowWidth / ImageSize.Width);
            }
            if (_verticalScale is not null)
            {
                _verticalScale.Length = (float)Math.Floor(point.Y * ImageData.ColumnLength / ImageSize.Height);
            }
        }

        /// <summary>
        /// Puts the cross through the middle of the selected data column and row.
        /// </summary>
        private void UpdateLocation()
        {
            if (ImageData is null || _horizontalScale is null || _verticalScale is null
                || ImageData.RowWidth == 0 || ImageData.ColumnLength == 0)
            {
                ToolBacking.SetLocation(null);
                return;
            }
            double x = (Math.Floor(_horizontalScale.Length) + 0.5) * ImageSize.Width / ImageData.RowWidth;
            double y = (Math.Floor(_verticalScale.Length) + 0.5) * ImageSize.Height / ImageData.ColumnLength;
            ToolBacking.SetLocation(new Point(x, y));
        }
    }
}
