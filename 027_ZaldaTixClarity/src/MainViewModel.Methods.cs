using CommunityToolkit.Mvvm.Input;
using Microsoft.Extensions.DependencyInjection;
using ZaldaTix.Clarity.Effects;
using ZaldaTix.Clarity.ImageEditors.ViewModels;

namespace ZaldaTix.Clarity;

/// <summary>
/// Implements main methods which doesn't require commanding mechanism to work.
/// </summary>
internal partial class MainViewModel
{
    #region Image controls
    /// <summary>
    /// Unselects the active control.
    /// </summary>
    public void UnsetSelectedMode()
    {
        // Stops an active pan first, then turns panning off altogether.
        ImageViewer.IsPanning = false;
        ImageViewer.CanPan = false;
        // The null-forgiving operator means this throws when no map editor is active; the first
        // layer serves as the default mode.
        MapEditor!.SelectedLayer = MapEditor!.Layers.FirstOrDefault();
    }

    #endregion

    /// <summary>
    /// Needs an exact runtime type match; subclasses do not match. When none matches, the selected
    /// layer is set to null.
    /// </summary>
    public void SelectControl(Type controlType)
    {
        // Select image control
        MapEditor!.SelectedLayer = MapEditor.Layers.FirstOrDefault(control => control.GetType() == controlType);
    }
}
