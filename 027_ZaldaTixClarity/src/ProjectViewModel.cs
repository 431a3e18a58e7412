/*
 * Coordinates the project screen: when the file browser's selected file changes, it loads a
 * pavement surface, builds intensity and range image builders and measurement scales, creates
 * longitudinal and transverse profile view models from the range data, and refreshes the map,
 * validation and profile tabs. Display options such as the data format and pixel highlighting are
 * pushed down to the child view models whenever they change. The intensity and range scales are
 * kept in step through property-changed handlers. These handlers are detached before each file
 * change and attached again after the new scales are built. The export commands save the current
 * file's intensity or range image and are enabled only while that data is non-empty.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.DependencyInjection;
using CommunityToolkit.Mvvm.Input;
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Api.IO;
using ZaldaTix.Clarity.Imaging;
using ZaldaTix.Clarity.Map;
using ZaldaTix.Clarity.Model;
using ZaldaTix.Clarity.Model.Extensions;
using ZaldaTix.Clarity.Profiles;
using System.Collections.ObjectModel;
using System.Text;
using System.Windows;
using Telerik.Windows.Controls.Map;
using LORDATIX.Units;

namespace ZaldaTix.Clarity
{
    public partial class ProjectViewModel : ObservableObject, IDisposable
    {
        /// <summary>
        /// Set by the first Dispose call so that later calls do nothing further.
        /// </summary>
        private bool disposedValue;
        private PavementSurfaceBuilder SurfaceBuilder { get; }
        private Settings Settings { get; }
        private readonly INumberFormatter _numberFormatter;
        public MapViewModel Map { get; }
        private IDialogFactory DialogFactory { get; }
        private DirectorySource Source { get; init; }
        private ViewModelFactory ViewModelFactory { get; init; }
        private readonly ImageExporter _imageExporter;
        private MagickQ16ImageFactory MagickImageFactory { get; }
        private readonly ScaleFactory _scaleFactory;
        private readonly IProfileViewModelFactory _profileViewModelFactory;

        /// <summary>
        /// Scales for the intensity image, created in ChangeFile from the intensity row and column
        /// resolution; the handlers below copy their length into the range scales.
        /// </summary>
        private Scale _intensityHorizontalScale;
        private Scale _intensityVerticalScale;

        /// <summary>
        /// Range-image scales, null until a file with range data is loaded; they are also passed to
        /// the profile view models, so the profiles and the range image share these scale objects.
        /// </summary>
        private Scale? _rangeHorizontalScale;
        private Scale? _rangeVerticalScale;

        /// <summary>
        /// The constructor fixes the tab order as 0 Map, 1 Validation, 2 Longitudinal, 3
        /// Transverse; ChangeFile addresses the tabs by these indices, so reordering the list means
        /// changing those indices too.
        /// </summary>
        public Collection<TabItemViewModel> FileDetails { get; }

        private TabItemViewModel? _selectedFileDetail;
        public TabItemViewModel? SelectedFileDetail
        {
            get => _selectedFileDetail;
            set
            {
                SetProperty(ref _selectedFileDetail, value);
            }
        }

        private int _selectedFileDetailIndex;
        public int SelectedFileDetailIndex
        {
            get => _selectedFileDetailIndex;
            set
            {
                SetProperty(ref _selectedFileDetailIndex, value);
            }
        }

        private PavementSurface? _surface;
        /// <summary>
        /// Only a changed reference re-queries the export commands' CanExecute, but HasData is
        /// recomputed on every assignment, including when the same value is set again.
        /// </summary>
        private PavementSurface? Surface
        {
            get => _surface;
            set
            {
                if (_surface != value)
                {
                    _surface = value;
                    ExportIntensityAsCommand.NotifyCanExecuteChanged();
                    ExportRangeAsCommand.NotifyCanExecuteChanged();
                }

                HasData = _surface is not null;
            }
        }

        [ObservableProperty]
        private GridLength _firstColumnWidth;
        /// <summary>
        /// Writes the splitter width into the view settings, from which the constructor restores
        /// it.
        /// </summary>
        partial void OnFirstColumnWidthChanged(GridLength value)
        {
            Settings.View.ProjectFirstColumnWidth = FirstColumnWidth.Value;
        }

        [ObservableProperty]
        private FileBrowserViewModel _fileBrowser;

        [ObservableProperty]
        private ImageViewerViewModel _intensity;

        [ObservableProperty]
        private ImageViewerViewModel _range;

        [ObservableProperty]
        private LongitudinalProfileViewModel? _longitudinalProfile;

        [ObservableProperty]
        private TransverseProfileViewModel? _transverseProfile;

        [ObservableProperty]
        private PropertiesViewModel? _properties;

        private FileValidationViewModel? _fileValidationVM;

        private DataFormatSpec? _dataFormat;
        /// <summary>
        /// A new format is passed to each child view model that exists, then RedrawProfiles runs,
        /// which clears both profiles while no surface is loaded or the format is null.
        /// </summary>
        internal DataFormatSpec? DataFormat
        {
            get => _dataFormat;
            set
            {
                if (_dataFormat != value)
                {
                    _dataFormat = value;

                    if (Properties is not null)
                    {
                        Properties.DataFormat = value;
                    }

                    if (Intensity is not null)
                    {
                        Intensity.DataFormat = value;
                    }

                    if (Range is not null)
                    {
                        Range.DataFormat = value;
                    }

                    if (LongitudinalProfile is not null)
                    {
                        LongitudinalProfile.DataFormat = value;
                    }

                    if (TransverseProfile is not null)
                    {
                        TransverseProfile.DataFormat = value;
                    }

                    RedrawProfiles();
                }
            }
        }

        [ObservableProperty]
        private bool _showValidPixels;
        /// <summary>
        /// Forwarded to both image viewers whether or not a file is loaded.
        /// </summary>
        partial void OnShowValidPixelsChanged(bool value)
        {
            if (Intensity is not null)
            {
                Intensity.ShowValidPixels = value;
            }

            if (Range is not null)
            {
                Range.ShowValidPixels = value;
            }
        }

        [ObservableProperty]
        private bool _highlightInvalidPixels;
        /// <summary>
        /// Unlike ShowValidPixels, this is forwarded only while a surface is loaded; a change made
        /// with no surface is not passed to the viewers.
        /// </summary>
        partial void OnHighlightInvalidPixelsChanged(bool value)
        {
            if (Surface is not null)
            {
                if (Intensity is not null)
                {
                    Intensity.HighlightInvalidPixels = value;
                }

                if (Range is not null)
                {
                    Range.HighlightInvalidPixels = value;
                }
            }
        }

        private bool _hasData;
        public bool HasData
        {
            get => _hasData;
            set
            {
                SetProperty(ref _hasData, value);
            }
        }

        private int _intensityColSpan;
        public int IntensityColSpan
        {
            get => _intensityColSpan;
            set
            {
                SetProperty(ref _intensityColSpan, value);
            }
        }

        private int _rangeColSpan;
        public int RangeColSpan
        {
            get => _rangeColSpan;
            set
            {
                SetProperty(ref _rangeColSpan, value);
            }
        }

        private RelayCommand? _exportIntensityAsCommand;
        /// <summary>
        /// Created lazily on first access; the Surface setter calls NotifyCanExecuteChanged on it
        /// whenever the loaded surface changes.
        /// </summary>
        public IRelayCommand ExportIntensityAsCommand => _exportIntensityAsCommand
            ??= new RelayCommand(ExportIntensityAs, CanExportIntensityAs);
        /// <summary>
        /// Suggests a save path built from the current file name with an added suffix and a .raw
        /// extension, then exports from the source file path rather than from the displayed image;
        /// if the dialog yields a null or empty path, nothing is exported.
        /// </summary>
        private async void ExportIntensityAs()
        {
            if (Surface is null) { return; }

            string filepath = FileHelpers.AppendSuffix(Surface.FilePath, " - intensity");
            filepath = Path.ChangeExtension(filepath, ".raw");
            (string path, int filterIndex) = DialogFactory.ShowSaveFileDialog(filepath, "RAW|*.raw|JPG|*.jpg|PNG|*.png|PGM|*.pgm", 1);
            if (!string.IsNullOrEmpty(path))
            {
                await _imageExporter.ExportIntensity(Surface.FilePath, path);
            }
        }
        private bool CanExportIntensityAs()
        {
            // With no surface or no intensity data the null-propagating chain yields null, and
            // null > 0 is false, so the command is disabled; a loaded file whose DataLength is 0
            // also disables it.
            return Surface?.IntensityData?.DataLength > 0;
        }

        private RelayCommand? _exportRangeAsCommand;
        public IRelayCommand ExportRangeAsCommand => _exportRangeAsCommand
            ??= new RelayCommand(ExportRangeAs, CanExportRangeAs);
        /// <summary>
        /// Follows the same steps as ExportIntensityAs, but adds a " - range" suffix and offers
        /// JPEG 2000 instead of PNG in the file type list.
        /// </summary>
        private async void ExportRangeAs()
        {
            if (Surface is null) { return; }

            string filepath = FileHelpers.AppendSuffix(Surface.FilePath, " - range");
            filepath = Path.ChangeExtension(filepath, ".raw");
            (string path, int filterIndex) = DialogFactory.ShowSaveFileDialog(filepath, "RAW|*.raw|JPG|*.jpg|JPEG 2000|*.jp2|PGM|*.pgm", 1);
            if (!string.IsNullOrEmpty(path))
            {
                await _imageExporter.ExportRange(Surface.FilePath, path);
            }
        }
        private bool CanExportRangeAs()
        {
            // Enabled only when the unregistered range data has a positive length, which is the
            // same buffer ChangeFile uses for the range image.
            return Surface?.RangeUnregisteredData?.DataLength > 0;
        }

        /// <summary>
        /// Raised at the end of ChangeFile, after the surface, viewers, tabs and properties have
        /// been updated, including when the selection was cleared.
        /// </summary>
        public event EventHandler? FileChanged;

        /// <summary>
        /// Intensity and Range are created before DataFormat is assigned so the setter can pass the
        /// saved format to them; no surface exists yet, so RedrawProfiles leaves both profiles
        /// null. Every later ChangeFile call comes from the file browser subscription.
        /// </summary>
        public ProjectViewModel(DirectorySource source, 
            ViewModelFactory viewModelFactory,
            PavementSurfaceBuilder surfaceBuilder,
            IDialogFactory dialogFactory,
            ImageExporter imageExporter,
            MagickQ16ImageFactory magickImageFactory,
            Settings settings, 
            MapViewModel mapViewModel,
            INumberFormatter numberFormatter,
            IProfileViewModelFactory profileViewModelFactory,
            ScaleFactory scaleFactory)
        {
            Source = source;
            ViewModelFactory = viewModelFactory;
            DialogFactory = dialogFactory;
            _imageExporter = imageExporter;
            SurfaceBuilder = surfaceBuilder;
            MagickImageFactory = magickImageFactory;
            _profileViewModelFactory = profileViewModelFactory;
            _scaleFactory = scaleFactory;

            Settings = settings;
            Map = mapViewModel;
            _numberFormatter = numberFormatter;

            FirstColumnWidth = new GridLength(Settings.View.ProjectFirstColumnWidth);
            FileBrowser = ViewModelFactory.CreateFileBrowserViewModel(Source);
            FileBrowser.PropertyChanged += FileBrowser_PropertyChanged;

            Intensity = ViewModelFactory.CreateImageViewModel(allowProfileSelector: true);
            Range = ViewModelFactory.CreateImageViewModel(allowProfileSelector: true);

            DataFormat = settings.Model.SelectedDataFormat;

            FileDetails = new Collection<TabItemViewModel>
            {
                new("Map"),
                new("Validation"),
                new("Longitudinal"),
                new("Transverse")
            };
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                disposedValue = true;
            }
        }

        /// <inheritdoc />
        public void Dispose()
        {
            // Do not change this code. Put clean-up code in 'Dispose(bool disposing)' method
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Reacts only to SelectedFile changes and ignores all other browser properties.
        /// </summary>
        private void FileBrowser_PropertyChanged(object? sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(FileBrowser.SelectedFile))
            {
                ChangeFile();
            }
        }

        /// <summary>
        /// Copies the intensity image's horizontal length and unit onto the range image's
        /// horizontal scale so both images show the same span; the three handlers below do the same
        /// for the other axis and in the other direction.
        /// </summary>
        private void IntensityHorizontalScale_PropertyChanged(object? sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (_intensityHorizontalScale is not null)
            {
                _rangeHorizontalScale?.SetScaledLength(_intensityHorizontalScale.ScaledLength, _intensityHorizontalScale.Unit);
            }
        }

        private void IntensityVerticalScale_PropertyChanged(object? sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (_intensityVerticalScale is not null)
            {
                _rangeVerticalScale?.SetScaledLength(_intensityVerticalScale.ScaledLength, _intensityVerticalScale.Unit);
            }
        }

        private void RangeHorizontalScale_PropertyChanged(object? sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (_rangeHorizontalScale is not null)
            {
                _intensityHorizontalScale?.SetScaledLength(_rangeHorizontalScale.ScaledLength, _rangeHorizontalScale.Unit);
            }
        }

        private void RangeVerticalScale_PropertyChanged(object? sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (_rangeVerticalScale is not null)
            {
                _intensityVerticalScale?.SetScaledLength(_rangeVerticalScale.ScaledLength, _rangeVerticalScale.Unit);
            }
        }


        /// <summary>
        /// Hooks only the scales that are non-null; ChangeFile calls RemoveScaleEventHandlers
        /// first, so each scale still referenced is detached before the handlers are added again.
        /// </summary>
        private void AddScaleEventHandlers()
        {
            if (_intensityHorizontalScale is not null)
            {
                _intensityHorizontalScale.PropertyChanged += IntensityHorizontalScale_PropertyChanged;
            }

            if (_intensityVerticalScale is not null)
            {
                _intensityVerticalScale.PropertyChanged += IntensityVerticalScale_PropertyChanged;
            }

            if (_rangeHorizontalScale is not null)
            {
                _rangeHorizontalScale.PropertyChanged += RangeHorizontalScale_PropertyChanged;
            }

            if (_rangeVerticalScale is not null)
            {
                _rangeVerticalScale.PropertyChanged += RangeVerticalScale_PropertyChanged;
            }
        }

        private void RemoveScaleEventHandlers()
        {
            if (_intensityHorizontalScale is not null)
            {
                _intensityHorizontalScale.PropertyChanged -= IntensityHorizontalScale_PropertyChanged;
            }

            if (_intensityVerticalScale is not null)
            {
                _intensityVerticalScale.PropertyChanged -= IntensityVerticalScale_PropertyChanged;
            }

            if (_rangeHorizontalScale is not null)
            {
                _rangeHorizontalScale.PropertyChanged -= RangeHorizontalScale_PropertyChanged;
            }

            if (_rangeVerticalScale is not null)
            {
                _rangeVerticalScale.PropertyChanged -= RangeVerticalScale_PropertyChanged;
            }
        }

        /// <summary>
        /// The order of steps matters: handlers are removed while the fields still reference the
        /// old scales, then the new scales are built, and only then are the handlers attached, so
        /// the previous file's scales stop feeding the new ones.
        /// </summary>
        private void ChangeFile()
        {
            RemoveScaleEventHandlers();

            if (FileBrowser.SelectedFile is null)
            {
                Surface = null;
            }
            else
            {
                // A null result from Create is handled below in the same way as having no file
                // selected.
                Surface = SurfaceBuilder.Create(FileBrowser.SelectedFile.FullPath);
            }

            if (Surface is null)
            {
                Intensity.ImageBuilder = null;
                Range.ImageBuilder = null;
                _fileValidationVM = null;

                LongitudinalProfile = null;
                TransverseProfile = null;
            }
            else
            {
                // An intensity buffer of length zero leaves the intensity viewer without an image
                // and creates no new intensity scales.
                if(Surface.IntensityData.DataLength == 0)
                {
                    Intensity.ImageBuilder = null;
                }
                else
                {
                    byte invalidPixelValue = Surface.Info.IntensityHeaders.InvalidPixelValue2d;
                    Intensity.ImageBuilder = new MagickImageBuilder(Surface.IntensityData, invalidPixelValue, MagickImageFactory);

                    _intensityHorizontalScale = _scaleFactory.Create(Surface.IntensityData.RowResolution, UnitId.Millimeters, Settings.Model.LongitudinalProfile);
                    _intensityVerticalScale = _scaleFactory.Create(Surface.IntensityData.ColumnResolution, UnitId.Millimeters, Settings.Model.TransverseProfile);
                    Intensity.ProfileSelectorVM?.SetScales(_intensityHorizontalScale, _intensityVerticalScale);
                }

                // Without registered range data, both viewers lose their profile selector and no
                // new profile view models are created in this branch.
                if (Surface.RangeRegisteredData.DataLength == 0)
                {
                    Range.ImageBuilder = null;
                    Range.AllowProfileSelector = false;
                    Intensity.AllowProfileSelector = false;
                }
                else
                {
                    ushort invalidPixelValue = Surface.Info.RangeHeaders.InvalidPixelValue3d;
                    // Range pixels use a ushort invalid value and normalization with both bounds
                    // set to 0.05, whereas the intensity builder uses a byte invalid value and
                    // sets no normalization.
                    Range.ImageBuilder = new MagickImageBuilder(Surface.RangeUnregisteredData, invalidPixelValue, MagickImageFactory)
                    {
                        UseNormalization = true,
                        NormalizationMin = 0.05,
                        NormalizationMax = 0.05,
                    };

                    // Horizontal scales come from the row resolution with the longitudinal profile
                    // settings, and vertical scales from the column resolution with the transverse
                    // settings, both in millimeters.
                    _rangeHorizontalScale = _scaleFactory.Create(Surface.RangeRegisteredData.RowResolution, UnitId.Millimeters, Settings.Model.LongitudinalProfile);
                    _rangeVerticalScale = _scaleFactory.Create(Surface.RangeRegisteredData.ColumnResolution, UnitId.Millimeters, Settings.Model.TransverseProfile);
                    Range.ProfileSelectorVM?.SetScales(_rangeHorizontalScale, _rangeVerticalScale);

                    Range.AllowProfileSelector = true;
                    Intensity.AllowProfileSelector = true;

                    LongitudinalProfile = _profileViewModelFactory.CreateLongitudinal(Surface, _rangeHorizontalScale);
                    TransverseProfile = _profileViewModelFactory.CreateTransverse(Surface, _rangeVerticalScale, Settings.Model.Rutting);
                }

                AddScaleEventHandlers();

                Location location;
                // A NaN in either coordinate means there is no usable position: the map is centred
                // on Location.Empty and its tab is hidden, while the marker is still placed at
                // that location.
                if (double.IsNaN(Surface.Info.GpsLatitude) || double.IsNaN(Surface.Info.GpsLongitude))
                {
                    location = Location.Empty;
                    FileDetails[0].Visibility = Visibility.Collapsed;
                    FileDetails[0].Content = null;
                }
                else
                {
                    location = new Location(Surface.Info.GpsLatitude, Surface.Info.GpsLongitude);
                    FileDetails[0].Visibility = Visibility.Visible;
                    FileDetails[0].Content = Map;
                }
                Map.Center = location;
                FileMarkerViewModel fileMarkerVM = new()
                {
                    Location = location
                };
                // The map shows exactly one marker, which replaces any marker from the previous
                // file.
                Map.DisplayItems.Clear();
                Map.DisplayItems.Add(fileMarkerVM);

                // For a loaded file the validation tab is always made visible, so the fallback
                // search below always finds a visible tab.
                _fileValidationVM = new FileValidationViewModel(CreateValidation(Surface.ValidationMessages));
                FileDetails[1].Content = _fileValidationVM;
                FileDetails[1].Visibility = Visibility.Visible;

                if(LongitudinalProfile is null)
                {
                    FileDetails[2].Visibility = Visibility.Collapsed;
                }
                else
                {
                    // The current format is copied onto the profile view model here; the
                    // DataFormat setter only does this when the format itself changes.
                    LongitudinalProfile.DataFormat = DataFormat;
                    FileDetails[2].Visibility = Visibility.Visible;
                }
                FileDetails[2].Content = LongitudinalProfile;

                if(TransverseProfile is null)
                {
                    FileDetails[3].Visibility = Visibility.Collapsed;
                }
                else
                {
                    TransverseProfile.DataFormat = DataFormat;
                    FileDetails[3].Visibility = Visibility.Visible;
                }
                FileDetails[3].Content = TransverseProfile;

                // If the selected tab has become hidden, the selection moves to the first visible
                // tab. Example: Map (0) is selected and the new file has NaN coordinates, so tab 0
                // is collapsed and the loop selects index 1, Validation.
                if (FileDetails[SelectedFileDetailIndex].Visibility != Visibility.Visible)
                {
                    for (int i = 0; i < FileDetails.Count; i++)
                    {
                        if (FileDetails[i].Visibility == Visibility.Visible)
                        {
                            SelectedFileDetailIndex = i;
                            break;
                        }
                    }
                }

                // Clears both profiles when DataFormat is null and otherwise leaves them as built.
                RedrawProfiles();
            }

            // A new properties view model is created on every file change, including a cleared
            // selection, and takes its format from the saved settings value.
            Properties = new PropertiesViewModel(_numberFormatter);
            Properties.DataFormat = Settings.Model.SelectedDataFormat;
            Properties.Surface = Surface;

            FileChanged?.Invoke(this, EventArgs.Empty);
        }
     
        /// <summary>
        /// Only ever clears state: with no surface or no format both profiles are set to null, and
        /// otherwise nothing changes.
        /// </summary>
        private void RedrawProfiles()
        {
            if(Surface is null ||
                DataFormat is null)
            {
                LongitudinalProfile = null;
                TransverseProfile = null;
                return;
            }
        }

        /// <summary>
        /// An empty list produces the single line "No issues detected."; otherwise each message
        /// goes on its own line, so two messages give two lines.
        /// </summary>
        private static string CreateValidation(IReadOnlyList<string> messages)
        {
            StringBuilder sb = new();
            if (messages.Count == 0)
            {
                sb.AppendLine("No issues detected.");
            }
            else
            {
                for (int i = 0; i < messages.Count; i++)
                {
                    sb.AppendLine(messages[i]);
                }
            }

            return sb.ToString();
        }
    }
}
