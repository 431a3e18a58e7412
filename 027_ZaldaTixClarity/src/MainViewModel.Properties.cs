/*
 * Exposes MainViewModel's bindable state. Scale and pan values pass straight through to the image
 * viewer. The selected file maps back to a source view model. The position readout follows the
 * position tool, and the tool toggles store flags that notify only on real changes.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using Microsoft.Extensions.DependencyInjection;
using ZaldaTix.Clarity.Effects;
using System.Windows.Media;

namespace ZaldaTix.Clarity;

/// <summary>
/// Implements the main view model's properties.
/// </summary>
internal partial class MainViewModel
{
    public ISourceFile? SelectedFile
    {
        get => _ActiveSourceViewModel?.Source;
        // Assigning a file makes the active source the first entry in Sources whose Source equals
        // it, or null if none matches. Nothing happens if the value equals the current source.
        set => SetProperty(_ActiveSourceViewModel?.Source, value, this, (m, v) =>
        m._ActiveSourceViewModel = m.Sources.FirstOrDefault(source => source.Source.Equals(v)), true);
    }

    public double DisplayedScaleFactor
    {
        // Rounds to one decimal for display, so 1.25 becomes 1.2 under the default banker's
        // rounding. The setter passes the unrounded value through, and change notices for both
        // come from the viewer's scale-factor handler.
        get => Math.Round(ScaleFactor, 1);
        set => ScaleFactor = value;
    }

    public double ScaleFactor
    {
        get => ImageViewer.ScaleFactor;
        set => ImageViewer.ScaleFactor = value;
    }

    public bool HasImage
    {
        // Reports false rather than throwing when no viewer is set.
        get => ImageViewer?.HasImage ?? false;
    }

    [ObservableProperty]
    public partial Brush ImageBackgroundBrush { get; set; }

    #region Position tool

    public PositionToolViewModel? PositionToolViewModel
    {
        get => _PositionToolViewModel;
        set
        {
            // PositionValue is refreshed only for a non-null tool, so clearing the tool keeps the
            // last readout shown.
            SetProperty(ref _PositionToolViewModel, value);

            if(_PositionToolViewModel != null )
            {
                PositionValue = _PositionToolViewModel.ToString();
            }
        }
    }
    PositionToolViewModel _PositionToolViewModel;

    public string PositionValue
    {
        get => field;
        set => SetProperty(ref field, value);
    }

    public string? LengthTitle
    {
        get => field;
        set => SetProperty(ref field, value);
    }
    #endregion

    /// <summary>
    /// Represents a ruttion readout.
    /// </summary>
    [ObservableProperty]
    public partial double? LengthValue { get; set; }

    /// <summary>
    /// Represents a ruttion readout.
    /// </summary>
    [ObservableProperty]
    public partial double? StddevValue { get; set; }

    public bool CanPan
    {
        get => ImageViewer.CanPan;
    }

    /// <summary>
    /// Gets or sets the ruler active state.
    /// </summary>
    public bool IsRulerActive
    {
        get => _IsRulerActive;
        set
        {
            // Assigning the current value again raises no PropertyChanged.
            if(_IsRulerActive != value)
            {
                _IsRulerActive = value;
                OnPropertyChanged();
            }
        }
    }

    /// <summary>
    /// Gets or sets the profile selector active state.
    /// </summary>
    public bool IsProfileSelectorActive
    {
        get => _IsProfileSelectorActive;
        set
        {
            if(_IsProfileSelectorActive != value)
            {
                _IsProfileSelectorActive = value;
                OnPropertyChanged();
            }
        }
    }

    [ObservableProperty]
    public partial string? Title { get; set; } = "ZaldaTix Clarity View";

    public string? StatusBarFile { get; set; }
}
