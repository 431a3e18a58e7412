/*
 * Drives an image view: it holds a rendered bitmap, a zoom level and two measuring tools, a ruler
 * and a profile selector, of which at most one is active. Setting ImageBuilder, ShowValidPixels or
 * HighlightInvalidPixels re-renders through RefreshImage. RefreshImage either hands the builder's
 * source data and the bitmap's pixel size to both tools, or clears the image and turns the tools
 * off when nothing renders. Zoom is requested through ScaleFactor, while the displayed scale comes
 * back through ActualScaleFactor, which is forwarded to the tools along with DataFormat. CanPan is
 * recomputed whenever the image, the zoom or the active tool changes.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Model;
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Telerik.Windows.Media.Imaging;

namespace ZaldaTix.Clarity.Imaging;
public partial class ImageViewerViewModel : ObservableObject, IDisposable
{
    private bool disposedValue;
    private RadBitmap? _image;
    [ObservableProperty, NotifyCanExecuteChangedFor(nameof(ZoomActualCommand)),
        NotifyCanExecuteChangedFor(nameof(ZoomToFitCommand))]
    private double _scaleFactor;
    private double _actualScaleFactor;
    private bool _allowProfileSelector;
    [ObservableProperty]
    private bool _hasImage;
    [ObservableProperty]
    private Cursor _imageCursor;
    [ObservableProperty]
    private bool _canPan;
    [ObservableProperty]
    private bool _isRulerActive;
    [ObservableProperty]
    private bool _isProfileSelectorActive;
    [ObservableProperty]
    private Brush _imageBackgroundBrush;
    private bool _showValidPixels;
    private bool _highlightInvalidPixels;
    private IImageToolViewModel? _activeTool;
    private IImageBuilder? _imageBuilder;
    private DataFormatSpec? _dataFormat;

    public RadBitmap? Image
    {
        get => _image;
        private set
        {
            // The zoom commands' CanExecute depends on Image, so they are re-queried here by hand;
            // HasImage follows, and its change handler recomputes CanPan.
            if (SetProperty(ref _image, value))
            {
                ZoomActualCommand.NotifyCanExecuteChanged();
                ZoomToFitCommand.NotifyCanExecuteChanged();

                HasImage = Image != null;
            }
        }
    }

    /// <summary>
    /// Holds the scale actually displayed, as opposed to the requested ScaleFactor; ZoomIn and
    /// ZoomOut step from it, and each change goes to the ruler's ZoomFactor and the profile
    /// selector's ScaleFactor.
    /// </summary>
    public double ActualScaleFactor
    {
        get => _actualScaleFactor;
        set
        {
            if (_actualScaleFactor != value)
            {
                _actualScaleFactor = value;

                RulerVM.ZoomFactor = value;
                if (ProfileSelectorVM != null)
                {
                    ProfileSelectorVM.ScaleFactor = value;
                }
            }
        }
    }

    public bool AllowProfileSelector
    {
        get => _allowProfileSelector;
        set
        {
            // Only a change to false while the selector is active turns it off, so withdrawing
            // permission cannot leave the tool running.
            if (SetProperty(ref _allowProfileSelector, value)
                && !value
                && IsProfileSelectorActive)
            {
                IsProfileSelectorActive = false;
                ActiveTool = null;
            }
        }
    }

    /// <summary>
    /// Each change to this flag or to HighlightInvalidPixels rebuilds the bitmap through
    /// RefreshImage.
    /// </summary>
    public bool ShowValidPixels
    {
        get => _showValidPixels;
        set
        {
            if (_showValidPixels != value)
            {
                _showValidPixels = value;
                RefreshImage();
            }
        }
    }

    public bool HighlightInvalidPixels
    {
        get => _highlightInvalidPixels;
        set
        {
            if (_highlightInvalidPixels != value)
            {
                _highlightInvalidPixels = value;
                RefreshImage();
            }
        }
    }

    private RulerViewModel RulerVM { get; }
    public ProfileSelectorViewModel? ProfileSelectorVM { get; }
    public IImageToolViewModel? ActiveTool
    {
        get => _activeTool;
        set
        {
            // An active tool takes over mouse input, so panning depends on it and CanPan is
            // refreshed on every change.
            if (SetProperty(ref _activeTool, value))
            {
                UpdateCanPan();
            }
        }
    }
    public IImageBuilder? ImageBuilder
    {
        get => _imageBuilder;
        set
        {
            // The view model owns the builder: the replaced one is disposed before the new one
            // renders, and Dispose releases the current one. Assigning the same instance again
            // does nothing, so it is neither disposed nor re-rendered.
            if (_imageBuilder != value)
            {
                _imageBuilder?.Dispose();
                _imageBuilder = value;
                RefreshImage();
            }
        }
    }
    public DataFormatSpec? DataFormat
    {
        get => _dataFormat;
        set
        {
            if (_dataFormat != value)
            {
                _dataFormat = value;
                RulerVM.DataFormat = value;
                if (ProfileSelectorVM != null)
                {
                    ProfileSelectorVM.DataFormat = value;
                }
            }
        }
    }

    [RelayCommand(CanExecute = nameof(CanZoomActual))]
    private void ZoomActual()
    {
        ScaleFactor = 1d;
    }
    private bool CanZoomActual()
    {
        // Disabled with no image, or when the requested scale is already 1, since pressing it
        // would change nothing.
        return Image != null && ScaleFactor != 1d;
    }

    [RelayCommand(CanExecute = nameof(CanZoomToFit))]
    private void ZoomToFit()
    {
        ScaleFactor = 0d;
    }
    private bool CanZoomToFit()
    {
        return Image != null && ScaleFactor != 0d;
    }

    public ImageViewerViewModel(RulerViewModel ruler, ProfileSelectorViewModel profileSelector)
    {
        ImageCursor = Cursors.Arrow;
        ProfileSelectorVM = profileSelector;
        RulerVM = ruler;
        // With no image yet, HasImage is false, so this leaves CanPan false.
        UpdateCanPan();

        ImageBackgroundBrush = Brushes.Red;
    }

    protected virtual void Dispose(bool disposing)
    {
        if (!disposedValue)
        {
            if (disposing)
            {
                ImageBuilder?.Dispose();
            }

            disposedValue = true;
        }
    }
    public void Dispose()
    {
        Dispose(true);
        GC.SuppressFinalize(this);
    }

    private void RefreshImage()
    {
        BitmapSource? bitmapSource = null;
        if (ImageBuilder != null)
        {
            // The display flags are pushed into the builder just before each render, because the
            // builder reads them when it creates the bitmap.
            ImageBuilder.HighlightInvalidPixels = HighlightInvalidPixels;
            ImageBuilder.ShowValidPixels = ShowValidPixels;
            bitmapSource = ImageBuilder.CreateBitmapSource();
        }

        // A missing builder, or one that returns no bitmap, leaves nothing to measure, so both
        // tools are turned off and their data cleared; Image = null also drops HasImage and, with
        // it, CanPan.
        if (bitmapSource == null)
        {
            IsProfileSelectorActive = false;
            IsRulerActive = false;
            ActiveTool = null;
            Image = null;
            RulerVM.ImageData = null;
            if (ProfileSelectorVM != null)
            {
                ProfileSelectorVM.ImageData = null;
            }
        }
        else
        {
            Image = new RadBitmap(bitmapSource);
            // Tools get the builder's source data but the rendered bitmap's pixel size, which
            // differs from the source when the builder stretches rows for pixel aspect.
            Size size = new(bitmapSource.PixelWidth, bitmapSource.PixelHeight);
            RulerVM.ImageData = ImageBuilder!.SourceData;
            RulerVM.ImageSize = size;
            if (ProfileSelectorVM != null)
            {
                ProfileSelectorVM.ImageData = ImageBuilder.SourceData;
                ProfileSelectorVM.ImageSize = size;
            }
        }
    }

    public void ZoomIn()
    {
        // Steps from the displayed scale, not the requested one, so after ZoomToFit (ScaleFactor
        // 0) a displayed 0.4 becomes 0.55.
        ScaleFactor = ActualScaleFactor + 0.15;
    }
    public void ZoomOut()
    {
        // Clamped at 0.05 so it never reaches 0, which would mean fit: from 0.1 the result is
        // max(0.05, -0.05) = 0.05.
        ScaleFactor = Math.Max(0.05, ActualScaleFactor - 0.15);
    }

    private void UpdateCanPan()
    {
        CanPan = HasImage
            && ActiveTool == null
            && ScaleFactor != 0;
    }

    partial void OnScaleFactorChanged(double value)
    {
        UpdateCanPan();
    }

    partial void OnHasImageChanged(bool value)
    {
        UpdateCanPan();
    }

    partial void OnIsRulerActiveChanged(bool value)
    {
        // The other tool is cleared before ActiveTool is set, because its false handler sets
        // ActiveTool to null; in the reverse order no tool would be left active.
        if (value)
        {
            IsProfileSelectorActive = false;
            ActiveTool = RulerVM;
        }
        else
        {
            ActiveTool = null;
        }
    }

    partial void OnIsProfileSelectorActiveChanged(bool value)
    {
        if (value)
        {
            // Same order as in the ruler handler; the cross cursor is shown only while the
            // selector is active.
            IsRulerActive = false;

            ActiveTool = ProfileSelectorVM;
            ImageCursor = Cursors.Cross;
        }
        else
        {
            ActiveTool = null;
            ImageCursor = Cursors.Arrow;
        }
    }
}
