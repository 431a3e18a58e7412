using CommunityToolkit.Mvvm.ComponentModel;

namespace ZaldaTix.Clarity.Imaging;

public partial class ImageViewerViewModel
{
    /// <summary>
    /// True while a pan drag is under way.
    /// </summary>
    [ObservableProperty]
    private bool _isPanning;
}
