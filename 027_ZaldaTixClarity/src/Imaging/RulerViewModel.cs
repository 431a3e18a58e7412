/*
 * Measures the length of a polyline drawn with a Telerik ruler tool and exposes it as a formatted
 * label and value. Every change to the tool's point collection recomputes the length and refreshes
 * whether Clear can run. Setting ImageData or ImageSize first recomputes the display-to-data scale
 * factors, then the length. ZoomFactor is only forwarded to the tool's ScaleFactor and does not
 * trigger a recalculation. The label and value stay empty until both DataFormat and ImageData are
 * set.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Windows;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Model;
using Telerik.Windows.Media.Imaging.Tools;
using LORDATIX.Units;

namespace ZaldaTix.Clarity.Imaging
{
    public partial class RulerViewModel : ObservableObject, IImageToolViewModel
    {
        private readonly INumberFormatter _numberFormatter;
        private DataFormatSpec _dataFormat;
        private IImageData _imageData;
        private double _zoomFactor;
        private Size _imageSize;
        /// <summary>
        /// Multipliers that turn a difference in display coordinates into data distance along each
        /// axis, set by CalculateScaleFactors.
        /// </summary>
        private double _displayToDataScaleX;
        private double _displayToDataScaleY;

        private IReadOnlyList<Point> Points { get; }

        public ITool Tool { get; }

        RulerTool ToolBacking { get; }

        public DataFormatSpec DataFormat
        {
            get { return _dataFormat; }
            set
            {
                if (_dataFormat != value)
                {
                    _dataFormat = value;
                    CalculateLength();
                }
            }
        }

        public IImageData ImageData
        {
            get { return _imageData; }
            set
            {
                if (_imageData != value)
                {
                    _imageData = value;
                    CalculateScaleFactors();
                    CalculateLength();
                }
            }
        }

        public double ZoomFactor
        {
            get { return _zoomFactor; }
            set
            {
                _zoomFactor = value;
                ToolBacking.ScaleFactor = value;
            }
        }

        public Size ImageSize
        {
            get { return _imageSize; }
            // There is no equality check here, so every assignment recomputes both the scale
            // factors and the length.
            set
            {
                _imageSize = value;
                CalculateScaleFactors();
                CalculateLength();
            }
        }

        public RulerViewModel(RulerTool tool, INumberFormatter numberFormatter)
        {
            Tool = tool;
            ToolBacking = tool;

            _numberFormatter = numberFormatter;
            Points = tool.Points;

            // This subscription keeps the length and ClearCommand in step with points that the
            // tool adds or removes.
            tool.Points.CollectionChanged += Points_CollectionChanged;
        }

        /// <summary>
        /// The toolkit generates ClearCommand from this method, and CanClear controls whether it is
        /// enabled.
        /// </summary>
        [RelayCommand(CanExecute = nameof(CanClear))]
        private void Clear()
        {
            Tool.ResetSettings();
        }

        private bool CanClear()
        {
            return Points.Count > 0;
        }

        [ObservableProperty]
        private string _lengthName = "";

        [ObservableProperty]
        private string _lengthValue = "";

        private void Points_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            CalculateLength();
            ClearCommand.NotifyCanExecuteChanged();
        }

        private void CalculateScaleFactors()
        {
            if (ImageData != null)
            {
                // The data extent along an axis is resolution times sample count, divided by the
                // displayed size; for example, 2 × 500 / 250 gives 4. A zero display size yields 0
                // instead of dividing by zero.
                _displayToDataScaleX = (ImageSize.Width == 0) ? 0 : ImageData.RowResolution * ImageData.RowWidth / ImageSize.Width;
                _displayToDataScaleY = (ImageSize.Height == 0) ? 0 : ImageData.ColumnResolution * ImageData.ColumnLength / ImageSize.Height;
            }
        }

        private void CalculateLength()
        {
            // Without a format or image data there is no unit or scale to use, so both texts are
            // cleared.
            if(DataFormat is null || ImageData is null)
            {
                LengthName = "";
                LengthValue = "";
                return;
            }

            // The result is the sum of each segment's length, so fewer than two points give 0. For
            // example, (0,0) to (3,4) with both scales at 1 gives 5.
            double distance = 0;
            for (int i = 1; i < Points.Count; i++)
            {
                double x = (Points[i].X - Points[i - 1].X) * _displayToDataScaleX;
                double y = (Points[i].Y - Points[i - 1].Y) * _displayToDataScaleY;
                distance += Math.Sqrt(x * x + y * y);
            }

            LengthName = $"Length ({_numberFormatter.FormatUnit(DataFormat.LongDistance.Unit)}):";
            // The summed distance is passed in as millimeters and formatted with the LongDistance
            // spec of DataFormat.
            LengthValue = _numberFormatter.FormatNumber(distance, UnitId.Millimeters, DataFormat.LongDistance);
        }
    }
}
