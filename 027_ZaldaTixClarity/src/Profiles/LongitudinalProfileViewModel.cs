/*
 * Drives the longitudinal profile panel. It keeps an editable offset text in step with a shared
 * Scale, turns a valid offset into a row index into the surface's range-registered data, and
 * rebuilds the chart when the offset or the data format changes. Scale changes made elsewhere
 * arrive through Scale_PropertyChanged and Refresh. Offset edits leave through UpdateScale, which
 * unsubscribes briefly so its own write does not echo back. Export writes the row at the current
 * index to a file the user chooses.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Api.IO;
using ZaldaTix.Clarity.Model;
using System.ComponentModel.DataAnnotations;
using System.IO;

namespace ZaldaTix.Clarity.Profiles
{
    public partial class LongitudinalProfileViewModel : ViewModelBase
    {
        private readonly IDialogFactory _dialogFactory;
        private readonly IProfileWriterFactory _exporterFactory;
        private readonly ProfileChartFactory _chartFactory;
        private readonly PavementSurface _surface;
        private readonly Scale _scale;
        private readonly INumberFormatter _formatter;

        /// <summary>
        /// Keeps its last value while Offset has validation errors.
        /// </summary>
        private int _offsetIndex;
        private string _offset = "";
        private string _offsetLabel = "";
        private ProfileChartViewModel? _chart;

        public ProfileChartViewModel? Chart 
        { 
            get => _chart; 
            // Every chart is a new instance, so each assignment raises a change and re-evaluates
            // CanExport through ExportCommand.
            set
            {
                SetProperty(ref _chart, value);
                ExportCommand.NotifyCanExecuteChanged();
            }
        }

        [CustomValidation(typeof(LongitudinalProfileViewModel), nameof(ValidateOffset))]
        public string Offset
        {
            get => _offset;
            set
            {
                // Validation runs inside SetProperty. UpdateScale must run before CreateChart so
                // that the chart uses the new _offsetIndex.
                if (SetProperty(ref _offset, value, true))
                {
                    UpdateScale();
                    CreateChart();
                }
            }
        }

        public string OffsetLabel
        { 
            get => _offsetLabel; 
            set => SetProperty(ref _offsetLabel, value);
        }

        /// <summary>
        /// Null until DataFormat is assigned, so it must be set before the offset is edited or the
        /// scale raises ScaledLength changes.
        /// </summary>
        private DataFormatSpec _dataFormat = null!;

        public DataFormatSpec DataFormat
        {
            get => _dataFormat;
            set
            {
                // Compared by reference. Refresh rewrites Offset in the new unit, which may
                // already rebuild the chart; CreateChart then rebuilds it anyway so the axis units
                // follow the new format even when the text is unchanged.
                if (_dataFormat != value)
                {
                    _dataFormat = value;
                    Refresh();
                    CreateChart();
                }
            }
        }

        public LongitudinalProfileViewModel(IDialogFactory dialogFactory,
                                            IProfileWriterFactory exporterFactory,
                                            ProfileChartFactory chartFactory,
                                            PavementSurface surface,
                                            Scale scale,
                                            INumberFormatter formatter)
        {
            _dialogFactory = dialogFactory;
            _exporterFactory = exporterFactory;
            _chartFactory = chartFactory;
            _surface = surface;
            _scale = scale;
            _formatter = formatter;
            _scale.PropertyChanged += Scale_PropertyChanged;
        }


        private void Scale_PropertyChanged(object? sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(_scale.ScaledLength))
            {
                Refresh();
            }
        }

        /// <summary>
        /// Parsing uses the current culture. For example, "12.5" passes, "-1" and "abc" fail, and
        /// "NaN" parses but fails the &gt;= 0 test.
        /// </summary>
        public static ValidationResult ValidateOffset(string text, ValidationContext _1)
        {
            if (float.TryParse(text, out float f) && f >= 0)
            {
                return ValidationResult.Success!;
            }
            return new ValidationResult("Offset must be at least 0.");
        }

        private void Refresh()
        {
            OffsetLabel = $"Offset ({_formatter.FormatUnit(DataFormat.LongDistance.Unit)})";
            Offset = _formatter.FormatNumber(_scale.ScaledLength, _scale.Unit, DataFormat.LongDistance);
        }

        private void CreateChart()
        {
            // An invalid offset still rebuilds the chart, but with location -1. The factory treats
            // that as out of range, so the chart has no data points.
            if (HasErrors)
            {
                Chart = _chartFactory.CreateLongitudinalChart(_surface.RangeRegisteredData, -1, DataFormat);
                return;
            }

            Chart = _chartFactory.CreateLongitudinalChart(_surface.RangeRegisteredData, _offsetIndex, DataFormat);
        }

        private void UpdateScale()
        {
            if (HasErrors)
            {
                return;
            }

            // Without unsubscribing, the ScaledLength write would call Refresh and overwrite the
            // text the user is typing with reformatted text.
            _scale.PropertyChanged -= Scale_PropertyChanged;
            _scale.ScaledLength = _formatter.ParseSingle(Offset, DataFormat.LongDistance.Unit, _scale.Unit);
            // Floors the scale's Length; for example, 7.9 selects row 7.
            _offsetIndex = (int)Math.Floor(_scale.Length);
            _scale.PropertyChanged += Scale_PropertyChanged;
        }

        [RelayCommand(CanExecute = nameof(CanExport))]
        private void Export()
        {
            // The suggested name has the form "<surface file name> - longitudinal - <offset>
            // <unit>".
            string scaleString = " - longitudinal - " + _formatter.FormatNumber(_scale.ScaledLength, _scale.Unit, DataFormat.LongDistance) +
                                 " " + _formatter.FormatUnit(DataFormat.LongDistance.Unit);
            string fileName = Path.GetFileNameWithoutExtension(_surface.FilePath) + scaleString;

            string filter = ProfileExportHelper.CreateFileFilter();
            (string saveFilePath, int filterIndex) = _dialogFactory.ShowSaveFileDialog(fileName, filter, 1);
            ProfileFileFormat format = ProfileExportHelper.GetFormatFromFilterIndex(filterIndex);
            if (!string.IsNullOrEmpty(saveFilePath))
            {
                using (IProfileWriter? writer = _exporterFactory.Create(saveFilePath, format))
                {
                    if (writer == null)
                    {
                        _dialogFactory.ShowMessage("Unrecognized file type.");
                        return;
                    }

                    // A false result is only reported to the user.
                    if (!writer.WriteLongitudinal(_surface.Info, _surface.RangeRegisteredData, _offsetIndex))
                    {
                        _dialogFactory.ShowMessage("Export failed.");
                    }
                }
            }
        }

        private bool CanExport() => !HasErrors && Chart != null;
    }
}
