/*
 * Edits the offset of one transverse profile across a pavement surface, and shows and exports the
 * chart at that offset. The user types the offset as text in the data format's long-distance unit.
 * A valid value is written to the shared Scale, floored into _offsetIndex, and then drives the
 * chart and RuttingVM.Location. Changes the Scale makes elsewhere flow back through Refresh, which
 * reformats the Offset text. Setting DataFormat does the same and also rebuilds the chart.
 * UpdateScale unhooks the Scale listener while it writes, so this loop does not feed back into
 * itself.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using ZaldaTix.Clarity.Api;
using ZaldaTix.Clarity.Api.IO;
using ZaldaTix.Clarity.Api.Utilities;
using ZaldaTix.Clarity.Model;
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;

namespace ZaldaTix.Clarity.Profiles
{
  public partial class TransverseProfileViewModel : ViewModelBase
  {
    private readonly IDialogFactory _dialogFactory;
    private readonly IProfileWriterFactory _exporterFactory;
    private readonly ProfileChartFactory _chartFactory;
    private readonly PavementSurface _surface;
    private readonly Scale _scale;
    private readonly INumberFormatter _formatter;

    /// <summary>
    /// Floor of the Scale's Length after the last valid offset. It is used as the chart, rutting
    /// and export index.
    /// </summary>
    private int _offsetIndex;
    
    private ProfileChartViewModel _chart;
    public RuttingViewModel RuttingVM { get; }

    private string _offset = "";
    private string _offsetLabel = "";
    private DataFormatSpec _dataFormat;
    
    public ProfileChartViewModel Chart
    {
      get => _chart;
      set
      {
        // CanExport depends on Chart, so the export command is told to re-query after every
        // assignment.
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
        // Returns early when the text is unchanged, so the scale and chart are left alone.
        if (!SetProperty(ref _offset, value, true))
          return;

        UpdateScale();
        CreateChart();
        // When the new text fails validation, the previous index is kept.
        RuttingVM.Location = _offsetIndex;
      }
    }

    public string OffsetLabel
    {
      get => _offsetLabel;
      set => SetProperty(ref _offsetLabel, value);
    }

    public DataFormatSpec DataFormat
    {
      get => _dataFormat;
      set
      {
        if (_dataFormat != value)
        {
          _dataFormat = value;
          RuttingVM.DataFormat = value;
          // Refresh reformats Offset in the new unit. If that text is unchanged, the Offset setter
          // does nothing, so the chart is rebuilt here explicitly with the new format.
          Refresh();
          CreateChart();
        }
      }
    }

    [RelayCommand(CanExecute = nameof(CanExport))]
    private void Export()
    {
      var offsetText = _formatter.FormatNumber(_scale.ScaledLength, _scale.Unit, DataFormat.LongDistance) + " " + _formatter.FormatUnit(DataFormat.LongDistance.Unit);

      // For a surface file road.dat, the default name becomes "road - transverse - " followed by
      // the formatted offset and unit.
      string defaultFileName = System.IO.Path.GetFileNameWithoutExtension(_surface.FilePath) + " - transverse - " + offsetText;
      string filter = ProfileExportHelper.CreateFileFilter();
      (string filePath, int filterIndex) = _dialogFactory.ShowSaveFileDialog(defaultFileName, filter, 1);
      var format = ProfileExportHelper.GetFormatFromFilterIndex(filterIndex);

      if (string.IsNullOrEmpty(filePath))
        return;

      // The exporter is disposed when the method returns, whether or not writing succeeds.
      using var exporter = _exporterFactory.Create(filePath, format);
      if (exporter is null)
      {
        _dialogFactory.ShowMessage("Unrecognized file type.");
        return;
      }

      // The exported index is the last valid _offsetIndex.
      var result = exporter.WriteTransverse(_surface.Info, _surface.RangeRegisteredData, _offsetIndex);
      if (!result)
        _dialogFactory.ShowMessage("Export failed.");
    }

    private bool CanExport()
    {
      return !HasErrors && Chart != null;
    }

    public TransverseProfileViewModel(IDialogFactory dialogFactory,
      IProfileWriterFactory exporterFactory,
      ProfileChartFactory chartFactory,
      PavementSurface surface,
      Scale scale,
      RuttingViewModel ruttingVM,
      INumberFormatter formatter)
    {
      _dialogFactory = dialogFactory;
      _exporterFactory = exporterFactory;
      _chartFactory = chartFactory;
      _surface = surface;
      _scale = scale;
      RuttingVM = ruttingVM;
      _formatter = formatter;
      // Keeps Offset in step when another holder of this Scale changes its ScaledLength.
      _scale.PropertyChanged += Scale_PropertyChanged;
    }

    private void Scale_PropertyChanged(object sender, PropertyChangedEventArgs e)
    {
      if (e.PropertyName == nameof(Scale.ScaledLength))
        Refresh();
    }

    private void Refresh()
    {
      OffsetLabel = "Offset (" + _formatter.FormatUnit(DataFormat.LongDistance.Unit) + ")";
      Offset = _formatter.FormatNumber(_scale.ScaledLength, _scale.Unit, DataFormat.LongDistance);
    }

    private void CreateChart()
    {
      if (HasErrors)
      {
        // While the offset text is invalid, the chart is built with -1 rather than a stale index.
        Chart = _chartFactory.CreateTransverseChart(_surface.RangeRegisteredData,
                                                    -1,
                                                    DataFormat);
      }
      else
      {
        Chart = _chartFactory.CreateTransverseChart(_surface.RangeRegisteredData,
                                                    _offsetIndex,
                                                    DataFormat);
      }
    }

    private void UpdateScale()
    {
      if (HasErrors)
        return;

      // Without unhooking, this write would fire Refresh, which would reformat Offset and re-enter
      // UpdateScale while the user's text is being applied.
      _scale.PropertyChanged -= Scale_PropertyChanged;

      _scale.ScaledLength = _formatter.ParseSingle(Offset, DataFormat.LongDistance.Unit, _scale.Unit);
      // For example, a Length of 12.7 gives index 12, so the profile is taken at the lower whole
      // step.
      _offsetIndex = (int)Math.Floor(_scale.Length);

      _scale.PropertyChanged += Scale_PropertyChanged;
    }

    public static ValidationResult ValidateOffset(string text, ValidationContext validationContext)
    {
      // Any text that parses as a float and is at least zero passes. For example, "-1" and "abc"
      // both fail with the message below.
      if (float.TryParse(text, out float result) && result >= 0)
        return ValidationResult.Success;

      return new ValidationResult("Offset must be at least 0.");
    }
  }
}
