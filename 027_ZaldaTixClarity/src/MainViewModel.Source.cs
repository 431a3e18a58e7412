using ZaldaTix.Clarity.ImageEditors.ViewModels;
using System.Windows.Media;


namespace ZaldaTix.Clarity;

/// <summary>
/// Implements methods related to loading, creating, and maintening source files.
/// </summary>
internal partial class MainViewModel
{
    /// <summary>
    /// (Deprecated) Gets the selected source
    /// </summary>
    public SourceViewModel? SelectedSource => _ActiveSourceViewModel;

    /// <summary>
    /// Gets the source image.
    /// </summary>
    public ImageSource? SelectedContent { get; private set; }
}
